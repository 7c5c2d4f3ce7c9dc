' Start (without arguments, and with a workbook), import a text return, and the About form.
Public Class StartJobsTests

    Private Shared Sub WithChild(body As Action(Of Process), ParamArray args() As String)
        Using p = ChildProgram.Start(args)
            Try
                body(p)
            Finally
                If Not p.HasExited Then p.Kill()
            End Try
        End Using
    End Sub

    ' Start without arguments: AppStartup.Main shows the About form; closing it ends the program.
    <Fact>
    Public Sub NoArguments_ShowsAboutForm()
        Dim before = ChildProgram.Windows().Keys.ToList()
        WithChild(Sub(p)
                      Dim w = ChildProgram.WaitWindow(Function(n) n = "About", before)
                      Assert.NotNull(w)
                      ChildProgram.CloseWindow(w)
                      Assert.True(p.WaitForExit(30000))
                      Assert.Equal(0, p.ExitCode)
                  End Sub)
    End Sub

    ' Start with a workbook, as a user starts it: the main window opens on the workbook, titled from its deductor sheet.
    <Fact>
    Public Sub WorkbookArgument_OpensMainWindow()
        Dim wb = TestWorkbook.Create(Path.Combine(TestFiles.NewDir(), "return.xlsm"))
        Dim before = ChildProgram.Windows().Keys.ToList()
        WithChild(Sub(p)
                      Dim w = ChildProgram.WaitWindow(Function(n) n.Contains(Deductor) AndAlso n.Contains(TypeExcel), before, 90000)
                      Assert.NotNull(w)
                      ChildProgram.CloseWindow(w)
                      Assert.True(p.WaitForExit(30000))
                      Assert.Equal(0, p.ExitCode)
                  End Sub, wb, "", TypeExcel)
    End Sub

    ' Start with a workbook: a missing argument gives the index-error message box (Main's Catch, MsgBox titled with the
    ' program's name: "Index was outside the bounds of the array."); after it the program ends.
    <Fact>
    Public Sub MissingArgument_ShowsIndexError()
        Dim wb = TestWorkbook.Create(Path.Combine(TestFiles.NewDir(), "return.xlsm"))
        Dim before = ChildProgram.Windows().Keys.ToList()
        WithChild(Sub(p)
                      Dim w = ChildProgram.WaitWindow(Function(n) n = "ExcelTestVB", before)
                      Assert.NotNull(w)
                      ChildProgram.CloseWindow(w)
                      Assert.True(p.WaitForExit(30000))
                      Assert.Equal(0, p.ExitCode)
                  End Sub, wb)
    End Sub

    ' Start with a workbook: a workbook that doesn't exist ends the program quietly.
    <Fact>
    Public Sub MissingWorkbook_EndsQuietly()
        WithChild(Sub(p)
                      Assert.True(p.WaitForExit(60000))
                      Assert.Equal(0, p.ExitCode)
                  End Sub, Path.Combine(TestFiles.NewDir(), "none.xlsm"), "", TypeExcel)
    End Sub

    ' Start with a workbook, in the test process: Timer1_Tick loads the workbook and Excel_Load lays it out for the type.
    <Theory>
    <InlineData(18055, False)>
    <InlineData(29148, True)>
    <InlineData(29157, False)>
    Public Sub OpenWorkbook_LaysOutSheets(typeToken As Integer, opensOnDataSheet As Boolean)
        Dim type = T(typeToken)
        Dim wb = TestWorkbook.Create(Path.Combine(TestFiles.NewDir(), "return.xlsm"))
        MainWindow.Use(wb, "", type, Sub(f, d)
            Assert.Equal(type, f.Label6.Text)
            Assert.Equal(Deductor, f.lblAssessName.Text)
            Assert.Equal("2019-20", f.lblFinYear.Text)
            Assert.Contains(Deductor & "- 2019-20- " & type, f.Text)
            Assert.Equal(If(opensOnDataSheet, T(32446), "deductorandfinyear"), f.SpreadsheetControl1.Document.Worksheets.ActiveWorksheet.Name)
            Assert.True(f.cboDeductee.Items.Count > 0 AndAlso f.cboChallanNo.Items.Count > 0)
            Using x = TestWorkbook.Saved(f)
                Assert.Equal("#,##0.00", x.Worksheet(TestWorkbook.ChallanSheet).Cell(T(50861)).Style.NumberFormat.Format)
                If opensOnDataSheet Then Assert.True(x.Worksheet(T(32446)).IsProtected)
            End Using
            ' The update check fails quietly offline: no dialog.
            Assert.Empty(d.Seen)
        End Sub)
    End Sub

    ' Import a text return at start (ImportExcelFile): challans go to the report sheet from row 3, deductees to S30733 from row 2.
    ' Return dates (ddMMyyyy) are read day first, as on the Indian host the program is made for (LANG=en_IN).
    <Fact>
    Public Sub TextFileArgument_ImportsRecords()
        Dim dir = TestFiles.NewDir()
        Dim wb = TestWorkbook.Create(Path.Combine(dir, "return.xlsm"))
        Dim txt = ReturnFile.Sample(TypeExcel, 2, 2).Deductee(3, "DEDUCTEE 2-3", 300, "14112021").Save(Path.Combine(dir, "return.txt"))
        MainWindow.Use(wb, txt, TypeExcel, Sub(f, d)
            AssertImported(f, d)
            Assert.Equal({"05-04-2019", "14-11-2021", "14-11-2021"}, {Cell(f, T(30733), 2, 7), Cell(f, T(30733), 6, 7), Cell(f, T(30733), 6, 15)})
        End Sub)
    End Sub

    Private Shared Sub AssertImported(f As Global.ExcelTestVB.Frm_ExcelUtility, d As Dialogs)
        Dim cs = TestWorkbook.ChallanSheet, ds = T(30733)
        Assert.Equal({"1", "2"}, {Cell(f, cs, 3, 0), Cell(f, cs, 4, 0)})
        Assert.Equal({5000.0, 10000.0}, {Activation.TextHelper.ParseAmount(Cell(f, cs, 3, 8)), Activation.TextHelper.ParseAmount(Cell(f, cs, 4, 8))})
        Assert.Equal({"DEDUCTEE 1-1", "DEDUCTEE 1-2", "DEDUCTEE 2-1", "DEDUCTEE 2-2"}, Enumerable.Range(2, 4).Select(Function(r) Cell(f, ds, r, 4)).ToArray())
        Assert.Equal({"1", "1", "2", "2"}, Enumerable.Range(2, 4).Select(Function(r) Cell(f, ds, r, 19)).ToArray())
        Assert.True(d.Saw(T(29357)), String.Join("; ", d.Seen))
        Assert.Equal(Deductor, f.lblAssessName.Text)
    End Sub

    ' Import a text return from the open window: BtnImport imports the start's text file again, written anew since (the
    ' start's import has closed it) and ending in a blank line, over cells changed since.
    <Fact>
    Public Sub ImportButton_ImportsRecords()
        Dim dir = TestFiles.NewDir()
        Dim wb = TestWorkbook.Create(Path.Combine(dir, "return.xlsm"))
        Dim txt = ReturnFile.Sample(TypeExcel, 2, 2).Save(Path.Combine(dir, "return.txt"))
        MainWindow.Use(wb, txt, TypeExcel, Sub(f, d)
            ReturnFile.Sample(TypeExcel, 2, 2).Save(txt)
            File.AppendAllText(txt, Environment.NewLine)
            f.SpreadsheetControl1.Document.Worksheets(TestWorkbook.ChallanSheet).Cells(3, 8).SetValue(0)
            f.SpreadsheetControl1.Document.Worksheets(T(30733)).Cells(5, 4).SetValue("")
            MainWindow.Click(f.BtnImport)
            AssertImported(f, d)
            Assert.Equal(2, d.Seen.Count)
        End Sub)
    End Sub

    ' Import a text return, a rejected record: a deductee without a date stops ImportExcelFile with its message;
    ' the records before it stay.
    <Fact>
    Public Sub RecordWithoutDate_IsRejected()
        Dim dir = TestFiles.NewDir()
        Dim wb = TestWorkbook.Create(Path.Combine(dir, "return.xlsm"))
        Dim txt = ReturnFile.Sample(TypeExcel, 1, 2).Deductee(3, "NO DATE", 300, "").Save(Path.Combine(dir, "return.txt"))
        MainWindow.Use(wb, txt, TypeExcel, Sub(f, d)
            Assert.Equal({"DEDUCTEE 1-1", "DEDUCTEE 1-2"}, {Cell(f, T(30733), 2, 4), Cell(f, T(30733), 3, 4)})
            Assert.Equal("", Cell(f, T(30733), 4, 7))
            Assert.Equal("NO DATE", Cell(f, T(30733), 4, 4))
            Assert.Contains("Date", d.Seen(0))
        End Sub)
    End Sub

    ' Import a text return, a batch of another form type: ImportExcelFile and ImportDataFile refuse it with their message
    ' and close the text file, so it can be written again.
    <Theory>
    <InlineData(29148, 18055, "TAN is Not Matching")>
    <InlineData(29157, 29164, "S239")>
    Public Sub BatchOfOtherType_IsRejected(typeToken As Integer, otherToken As Integer, message As String)
        Dim dir = TestFiles.NewDir()
        Dim wb = TestWorkbook.Create(Path.Combine(dir, "return.xlsm"))
        Dim txt = New ReturnFile(T(typeToken)).Header().Batch(T(otherToken)).Save(Path.Combine(dir, "return.txt"))
        MainWindow.Use(wb, txt, T(typeToken), Sub(f, d)
            Assert.True(d.Saw(message), String.Join("; ", d.Seen))
            File.WriteAllText(txt, "")
        End Sub)
    End Sub

    ' Import a text return with ImportExcelFile3: a batch whose challan value is not 15 characters is refused with
    ' the message S275 and nothing is imported.
    <Fact>
    Public Sub ShortChallanValue_IsRejected()
        Dim dir = TestFiles.NewDir()
        Dim wb = TestWorkbook.Create(Path.Combine(dir, "return.xlsm"))
        Dim txt = New ReturnFile(TypeExcel3).Header().Batch(challanValue:="SHORT").Challan(1, 5000).Save(Path.Combine(dir, "return.txt"))
        MainWindow.Use(wb, txt, TypeExcel3, Sub(f, d)
            Assert.True(d.Saw(T(275)), String.Join("; ", d.Seen))
            Assert.Equal(1000.0, Activation.TextHelper.ParseAmount(Cell(f, TestWorkbook.ChallanSheet, 3, 1)))
        End Sub)
    End Sub

    ' Import a text return with ImportExcelFile3: the challan goes to the report sheet (its date joined
    ' with the separator S356), its deductee's name to S29541.
    <Fact>
    Public Sub Excel3Import_ImportsChallans()
        Dim dir = TestFiles.NewDir()
        Dim wb = TestWorkbook.Create(Path.Combine(dir, "return.xlsm"))
        Dim txt = ReturnFile.Sample(TypeExcel3, 1, 1).Save(Path.Combine(dir, "return.txt"))
        MainWindow.Use(wb, txt, TypeExcel3, Sub(f, d)
            Dim cs = TestWorkbook.ChallanSheet
            Assert.Equal("1", Cell(f, cs, 3, 0))
            Assert.Equal(5000.0, Activation.TextHelper.ParseAmount(Cell(f, cs, 3, 7)))
            Assert.Equal("05" & T(356) & "04" & T(356) & "2019", Cell(f, cs, 3, 10))
            Assert.Equal("DEDUCTEE 1-1", Cell(f, T(29541), 2, 4))
        End Sub)
    End Sub

    ' Import a text return with ImportExcelFile3: a blank line is skipped and the records after it are imported.
    <Fact>
    Public Sub Excel3Import_SkipsBlankLine()
        Dim dir = TestFiles.NewDir()
        Dim wb = TestWorkbook.Create(Path.Combine(dir, "return.xlsm"))
        Dim txt = New ReturnFile(TypeExcel3).Header().Batch().Challan(1, 5000).Challan(2, 10000).Save(Path.Combine(dir, "return.txt"))
        Dim lines = File.ReadAllLines(txt).ToList() : lines.Insert(3, "") : File.WriteAllLines(txt, lines)
        MainWindow.Use(wb, txt, TypeExcel3, Sub(f, d)
            Assert.Equal(10000.0, Activation.TextHelper.ParseAmount(Cell(f, TestWorkbook.ChallanSheet, 4, 7)))
        End Sub)
    End Sub

    ' Import a text return with ImportExcelFile3: a deductee without dates is imported, and so is the one after it.
    <Fact>
    Public Sub Excel3Import_DeducteeWithoutDates()
        Dim dir = TestFiles.NewDir()
        Dim wb = TestWorkbook.Create(Path.Combine(dir, "return.xlsm"))
        Dim txt = New ReturnFile(TypeExcel3).Header().Batch().Challan(1, 5000).Deductee(1, "NO DATE", 100, "").Deductee(2, "NO DATE EITHER", 200, "").Save(Path.Combine(dir, "return.txt"))
        MainWindow.Use(wb, txt, TypeExcel3, Sub(f, d)
            Assert.Equal({"NO DATE", "NO DATE EITHER"}, {Cell(f, T(29541), 2, 4), Cell(f, T(29541), 3, 4)})
        End Sub)
    End Sub

    ' Import a text return with ImportExcelFile3, short archive records (S987, 67 fields) and their charge lines (S1070)
    ' of a 2019 return: both are imported, and a record without charge lines gets none of the previous record's amounts
    ' in its total (column 50).
    <Fact>
    Public Sub Excel3Import_ArchiveRecordStartsFromZero()
        Dim dir = TestFiles.NewDir()
        Dim wb = TestWorkbook.Create(Path.Combine(dir, "return.xlsm"))
        Dim txt = New ReturnFile(TypeExcel3).Header().Add(T(234), 62, 4, TypeExcel3, 7, ReturnFile.ChallanValue, 16, "20192020", 17, T(15050)).
            Challan(1, 5000).Add(T(987), 67, 3, 1).Add(T(1070), 7, 5, T(1123), 6, "700").Add(T(987), 67, 3, 2).Save(Path.Combine(dir, "return.txt"))
        MainWindow.Use(wb, txt, TypeExcel3, Sub(f, d)
            Assert.Equal({"700", "0"}, {Cell(f, T(29630), 2, 50), Cell(f, T(29630), 3, 50)})
        End Sub)
    End Sub

    ' Import a text return with ImportExcelFile3, an archive record of a 2016 return and its tax line: the tax keeps out
    ' of columns 31 and 32, which in that year's layout hold the record's status fields.
    <Fact>
    Public Sub Excel3Import_TaxLineKeepsStatusColumns2016()
        Dim dir = TestFiles.NewDir()
        Dim wb = TestWorkbook.Create(Path.Combine(dir, "return.xlsm"))
        Dim txt = New ReturnFile(TypeExcel3).Header().Add(T(234), 62, 4, TypeExcel3, 7, ReturnFile.ChallanValue, 16, "20162017", 17, T(15050)).
            Challan(1, 5000).Add(T(987), 67, 3, 1, 39, "A", 40, "B").Add(T(1070), 7, 5, T(1141), 6, "100").Save(Path.Combine(dir, "return.txt"))
        MainWindow.Use(wb, txt, TypeExcel3, Sub(f, d)
            Assert.Equal({"A", "B"}, {Cell(f, T(29663), 2, 31), Cell(f, T(29663), 2, 32)})
        End Sub)
    End Sub

    ' About: a click on the window's own surface opens the About form.
    <Fact>
    Public Sub WindowClick_ShowsAbout()
        Dim wb = TestWorkbook.Create(Path.Combine(TestFiles.NewDir(), "return.xlsm"))
        MainWindow.Use(wb, "", TypeExcel, Sub(f, d)
            GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, {EventArgs.Empty})
            Assert.True(d.Saw("About: "), String.Join("; ", d.Seen))
            Assert.True(Activation.AppStartup.AboutForm.IsDisposed OrElse Not Activation.AppStartup.AboutForm.Visible)
        End Sub)
    End Sub

    ' The older importer (clsImport24) splits each line of a return on the fields' separator: the
    ' deductor's line gives its PAN, TAN and quarter.
    <Fact>
    Public Sub Import24_ReadsTheFieldsOfALine()
        Dim txt = New ReturnFile(TypeExcel).Add("BD", 16, 2, "ABCPE1000F", 4, Tan, 9, "Q4").Save(Path.Combine(TestFiles.NewDir(), "return.txt"))
        Dim imp As New Global.ExcelTestVB.clsImport24()
        Using sr As New StreamReader(txt)
            imp.GetType().GetMethod("dataImport", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(imp, {sr})
        End Using
        Dim info = CType(imp.GetType().GetField("Companyinfo", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(imp), Activation.RowCounter.EntryRecord)
        Assert.Equal({"ABCPE1000F", Tan, "Q4"}, {info.Deductorpan, info.DeductorTAN, info.Quarter})
    End Sub

    ' The imported records written to S30733 (FillWorksheet2): the section in column 28 stays, the
    ' row's blank cell being column 27.
    <Fact>
    Public Sub FilledRow_KeepsSection()
        Dim wb = TestWorkbook.Create(Path.Combine(TestFiles.NewDir(), "return.xlsm"))
        MainWindow.Use(wb, "", TypeExcel, Sub(f, d)
            Dim flags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
            Dim rec(0) As Activation.RowCounter.ReportRow
            rec(0).c2Sectie1Srl = "SEC1" : rec(0).c12VervoerMiddel = "05/04/2019"
            f.GetType().GetField("_records", flags).SetValue(f, rec)
            f.GetType().GetField("_rowCount", flags).SetValue(f, 1.0)
            f.GetType().GetField("_deducteeCount", flags).SetValue(f, 2019)
            f.GetType().GetMethod("FillWorksheet2", flags).Invoke(f, Nothing)
            Assert.Equal("SEC1", Cell(f, T(30733), 2, 28))
        End Sub)
    End Sub

    ' ImportExcelData (comma-separated return): the challan's and the deductee's ddMMyyyy dates are read day first and
    ' stored day first in the culture's separator, on the Indian host as on a month-first (en-US) one.
    <Fact>
    Public Sub ImportExcelData_ReadsDatesDayFirst()
        Dim dir = TestFiles.NewDir()
        Dim wb = TestWorkbook.Create(Path.Combine(dir, "return.xlsm"))
        Dim e = Enumerable.Repeat("", 40).ToArray(), c = Enumerable.Repeat("", 36).ToArray()
        e(1) = "E" : e(3) = "1" : e(17) = "05042019"
        c(1) = "C" : c(4) = "1" : c(22) = "05042019" : c(23) = "14112021"
        Dim txt = Path.Combine(dir, "return.txt")
        File.WriteAllLines(txt, {String.Join(",", e), String.Join(",", c)})
        MainWindow.Use(wb, "", TypeExcel, Sub(f, d)
            Dim flags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
            Dim saved = Threading.Thread.CurrentThread.CurrentCulture
            For Each name In {"en-IN", "en-US"}
                Try
                    Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo(name)
                    Activation.AppStartup.ErrorText = txt
                    f.GetType().GetMethod("ImportExcelData", flags).Invoke(f, Nothing)
                    Dim ch = CType(f.GetType().GetField("_errorRecords", flags).GetValue(f), Activation.RowCounter.ItemRow())
                    Dim rs = CType(f.GetType().GetField("_records", flags).GetValue(f), Activation.RowCounter.ReportRow())
                    Dim sep = Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator
                    Assert.Equal({"05" & sep & "04" & sep & "2019", "05" & sep & "04" & sep & "2019", "14" & sep & "11" & sep & "2021"},
                                 {ch(ch.Length - 1).Challan_Date, rs(rs.Length - 1).Payment_Date, rs(rs.Length - 1).Deduction_Date})
                Finally
                    Threading.Thread.CurrentThread.CurrentCulture = saved
                End Try
            Next
        End Sub)
    End Sub

    ' Import a text return with ImportDataFile on a month-first (en-US) machine: a header dated 14112021 is read day
    ' first and the challan after it is imported.
    <Fact>
    Public Sub DataFileImport_ReadsDatesDayFirst()
        Dim dir = TestFiles.NewDir()
        Dim wb = TestWorkbook.Create(Path.Combine(dir, "return.xlsm"))
        Dim txt = New ReturnFile(T(29157)).Add(T(209), 18, 2, Tan, 4, "14112021", 6, "1", 9, "R").Batch().Challan(1, 5000).Save(Path.Combine(dir, "return.txt"))
        Dim saved As Globalization.CultureInfo = Nothing
        Ui.Run(Sub()
                   saved = Threading.Thread.CurrentThread.CurrentCulture
                   Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
               End Sub)
        Try
            MainWindow.Use(wb, txt, T(29157), Sub(f, d)
                Assert.Equal({"1", "5000"}, {Cell(f, TestWorkbook.ChallanSheet, 3, 0), Cell(f, TestWorkbook.ChallanSheet, 3, 2)})
            End Sub)
        Finally
            Ui.Run(Sub() Threading.Thread.CurrentThread.CurrentCulture = saved)
        End Try
    End Sub

    ' Import a text return with ImportDataFile, a challan line whose number is not numeric: the import stops and says
    ' why, instead of only logging it.
    <Fact>
    Public Sub DataFileImport_ShowsError()
        Dim dir = TestFiles.NewDir()
        Dim wb = TestWorkbook.Create(Path.Combine(dir, "return.xlsm"))
        Dim txt = New ReturnFile(T(29157)).Header().Batch().Add(T(927), 42, 3, "X").Save(Path.Combine(dir, "return.txt"))
        MainWindow.Use(wb, txt, T(29157), Sub(f, d)
            Assert.True(d.Saw("""X"""), String.Join("; ", d.Seen))
        End Sub)
    End Sub
End Class
