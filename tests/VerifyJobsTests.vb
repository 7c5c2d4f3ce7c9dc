' Verify data and Generate the text file, and the licence gate before them.
' No licence is present: as a user runs them both stop at LicenseValidator.RegisterComponent. Behind
' the gate the tests call the code that runs after it, with the licence module's state set here.
Public Class VerifyJobsTests

    ''' <summary>TestWorkbook with what Verify checks filled in: deductor details (S32446 column B),
    ''' the year on S31610, two challans and three deductee rows of a checked kind on S30733
    ''' (zero-based cells). badDate puts a date in the wrong format on the second deductee (H4).</summary>
    Private Shared Function Workbook(badDate As Boolean) As String
        Dim p = TestWorkbook.Create(Path.Combine(TestFiles.NewDir(), "return.xlsm"), 2, 3)
        Using x As New ClosedXML.Excel.XLWorkbook(p)
            Dim put = Sub(sheet As String, r As Integer, c As Integer, v As String) x.Worksheet(sheet).Cell(r + 1, c + 1).SetValue(v)
            put(T(31610), 29, 1, "2019-20")
            For Each rv In {"0=12345", "3=ADDR1", "4=ADDR2", "9=" & T(1424), "10=110001", "13=123", "14=X", "15=X", "16=X",
                            "17=X", "18=X", "23=" & T(1424), "24=X", "26=X", "27=X"}
                put(T(32446), CInt(rv.Split("="c)(0)), 1, rv.Split("="c)(1))
            Next
            put(T(32446), 17, 2, "NA")
            For r = 3 To 4
                put(TestWorkbook.ChallanSheet, r, 1, "") : put(TestWorkbook.ChallanSheet, r, 11, "05/04/2019")
            Next
            For r = 2 To 4
                For Each cv In {"0=D00" & r, "1=1", "2=NA", "6=1000", "7=05/04/2019", "11=", "20=" & T(34641), "28=Directorate of Sugarcane Development"}
                    put(T(30733), r, CInt(cv.Split("="c)(0)), cv.Split("="c)(1))
                Next
            Next
            If badDate Then put(T(30733), 3, 7, "2019-04-05")
            x.Save()
        End Using
        Return p
    End Function

    Private Shared Function Errors(f As Global.ExcelTestVB.Frm_ExcelUtility) As String()
        Return f.LVErrorList.Items.Cast(Of ListViewItem)().Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Skip(1).Select(Function(s) s.Text))).ToArray()
    End Function

    Private Shared Function Red(f As Global.ExcelTestVB.Frm_ExcelUtility, sheet As String, r As Integer, c As Integer) As Boolean
        Return f.SpreadsheetControl1.Document.Worksheets(sheet).Cells(r, c).FillColor.ToArgb() = Drawing.Color.Red.ToArgb()
    End Function

    ' The gate as a user meets it: Verify data and Generate text file stop at RegisterComponent, which
    ' finds no licence and shows its message S105216 (and the first time a file dialog, cancelled
    ' here); the refusal S61298 follows. No check runs, nothing is marked or listed, and Generate
    ' then asks to verify first.
    <Fact>
    Public Sub Gate_RefusesVerifyAndGenerate()
        Dim wb = Workbook(badDate:=True)
        MainWindow.Use(wb, "", TypeExcel, Sub(f, d)
            MainWindow.Click(f.VerifyDataToolStripMenuItem)
            Assert.Equal("ExcelTestVB: " & T(105216), d.Seen.First())
            Assert.Equal("ExcelTestVB: " & T(61298), d.Seen.Last())
            Assert.Empty(Errors(f))
            Assert.False(Red(f, T(30733), 3, 7))
            Assert.False(f.pnlErrorList.Visible)
            MainWindow.Click(f.btn_GenerateText)
            Assert.Equal("ExcelTestVB: Please verify the file first", d.Seen.Last())
            Assert.Empty(Errors(f))
        End Sub, Function() New Dialogs() With {.Buttons = {"OK", "Cancel"}})
    End Sub

    ' Verify data behind the gate (IsInitialized set, so VerifyData_Brasatia_ETDS asks for no licence): the
    ' wrongly written date is marked red and listed; once corrected, the sheet verifies with no errors
    ' (the red fill stays: the date check only ever sets it).
    ' (The offer to write the text file follows inline in BtnVerify_Click, after the gate.)
    <Fact>
    Public Sub Verify_MarksAndListsBadCells()
        Dim wb = Workbook(badDate:=True)
        MainWindow.Use(wb, "", TypeExcel, Sub(f, d)
            Dim wasInitialized = Activation.LicenseValidator.IsInitialized
            Activation.LicenseValidator.IsInitialized = True
            Try
                f.VerifyData_Brasatia_ETDS()
                Assert.Equal({T(30733) & "|4|2019-04-05|" & T(69668) & "|H4|" & T(21330)}, Errors(f))
                Assert.True(Red(f, T(30733), 3, 7))
                f.SpreadsheetControl1.Document.Worksheets(T(30733)).Cells(3, 7).SetValue("05/04/2019")
                f.VerifyData_Brasatia_ETDS()
                Assert.Empty(Errors(f))
                Assert.Empty(d.Seen)
                ' An empty year cell stops the check with its message and ends the batch update.
                f.SpreadsheetControl1.Document.Worksheets(T(31610)).Cells(29, 1).SetValue("")
                f.VerifyData_Brasatia_ETDS()
                Assert.True(d.Saw(T(89306)), String.Join("; ", d.Seen))
                Assert.False(CType(f.SpreadsheetControl1.Document, DevExpress.Utils.IBatchUpdateable).IsUpdateLocked)
            Finally
                Activation.LicenseValidator.IsInitialized = wasInitialized
            End Try
        End Sub)
    End Sub

    ' Verify data behind the gate for form type S18055: every challan row up to the marker row S51556
    ' is checked, and the totals, shown with group separators, are added in full into the control total
    ' (S31610 B35).
    <Fact>
    Public Sub VerifyReport_TotalsEveryChallanBeforeMarker()
        Dim wb = TestWorkbook.Create(Path.Combine(TestFiles.NewDir(), "return.xlsm"), 2, 3)
        Using x As New ClosedXML.Excel.XLWorkbook(wb)
            x.Worksheet(T(31610)).Cell(31, 2).SetValue("2019-20")
            x.Worksheet(TestWorkbook.ChallanSheet).Cell(6, 2).SetValue(T(51556))
            x.Worksheet(TestWorkbook.ChallanSheet).Range("H4:H5").Style.NumberFormat.Format = "#,##0.00"
            x.Save()
        End Using
        MainWindow.Use(wb, "", TypeExcel3, Sub(f, d)
            VerifyBehindGate(f)
            Assert.Equal("3000", TestWorkbook.Cell(f, T(31610), 34, 1))
        End Sub)
    End Sub

    ' Verify behind the gate: a challan amount typed with a letter (1O00, read by Val as 1) is marked
    ' red and listed as not numeric.
    <Fact>
    Public Sub Verify_ListsMistypedChallanAmount()
        MainWindow.Use(Workbook(badDate:=False), "", TypeExcel, Sub(f, d)
            f.SpreadsheetControl1.Document.Worksheets(TestWorkbook.ChallanSheet).Cells(3, 2).SetValue("1O00")
            VerifyBehindGate(f)
            Assert.Equal({TestWorkbook.ChallanSheet & "|4|1O00|" & T(65299) & "|C4|" & T(21330)}, Errors(f))
            Assert.True(Red(f, TestWorkbook.ChallanSheet, 3, 2))
        End Sub)
    End Sub

    ' Verify behind the gate writes the number of deductee rows (three) into S32446 B37.
    <Fact>
    Public Sub Verify_WritesDeducteeCount()
        MainWindow.Use(Workbook(badDate:=False), "", TypeExcel, Sub(f, d)
            VerifyBehindGate(f)
            Assert.Equal("3", Cell(f, T(32446), 36, 1))
        End Sub)
    End Sub

    ''' <summary>Verify data behind the gate (IsInitialized set, as above).</summary>
    Private Shared Sub VerifyBehindGate(f As Global.ExcelTestVB.Frm_ExcelUtility)
        Dim wasInitialized = Activation.LicenseValidator.IsInitialized
        Activation.LicenseValidator.IsInitialized = True
        Try
            f.VerifyData_Brasatia_ETDS()
        Finally
            Activation.LicenseValidator.IsInitialized = wasInitialized
        End Try
    End Sub

    ''' <summary>Verify data behind the gate, on a workbook first changed by edit.</summary>
    Private Shared Sub VerifyEdited(formType As String, edit As Action(Of ClosedXML.Excel.XLWorkbook), check As Action(Of Global.ExcelTestVB.Frm_ExcelUtility, Dialogs))
        Dim wb = Workbook(badDate:=False)
        Using x As New ClosedXML.Excel.XLWorkbook(wb)
            edit(x)
            x.Save()
        End Using
        MainWindow.Use(wb, "", formType, Sub(f, d)
            VerifyBehindGate(f)
            check(f, d)
        End Sub)
    End Sub

    ' A 2021-22 return whose second deductee has no date (H4): the blank date is listed and the
    ' rows after it are still checked (H5), with no conversion error ending the run.
    <Fact>
    Public Sub Verify_2021BlankDate_ListsItAndGoesOn()
        VerifyEdited(TypeExcel, Sub(x)
                                    x.Worksheet(T(31610)).Cell(30, 2).SetValue("2021-22")
                                    x.Worksheet(T(30733)).Cell(4, 8).SetValue("")
                                    x.Worksheet(T(30733)).Cell(5, 8).SetValue("2019-04-05")
                                End Sub,
                     Sub(f, d)
                         Assert.Equal({T(30733) & "|4||" & T(69668) & "|H4|" & T(21330), T(30733) & "|5|2019-04-05|" & T(69668) & "|H5|" & T(21330)}, Errors(f))
                         Assert.Empty(d.Seen)
                     End Sub)
    End Sub

    ' Form type S29157 (ValidateAndLoadSheet): a checked row with S34641 in column 20 and no date in
    ' column 14 does not end the run, so the next row is checked too; column 18's entries carry the
    ' row number the sheet shows (S3, S4).
    <Fact>
    Public Sub Verify_LoadSheet_BlankColumn14_GoesOn()
        VerifyEdited(T(29157), Sub(x)
                                   x.Worksheet(T(29541)).Cell(3, 28).SetValue(T(50190))
                                   x.Worksheet(T(29541)).Cell(4, 28).SetValue(T(50190))
                                   x.Worksheet(T(29541)).Cell(3, 21).SetValue(T(34641))
                               End Sub,
                     Sub(f, d)
                         Assert.Contains(T(29541) & "|3||" & T(68788) & "|S3|" & T(21330), Errors(f))
                         Assert.Contains(T(29541) & "|4||" & T(68788) & "|S4|" & T(21330), Errors(f))
                         Assert.Empty(d.Seen)
                     End Sub)
    End Sub

    ' Form type S18055 with the salary details (S15050 in B32): the bottom row of the Main sheet is
    ' checked like the others, so its blank column A (A4) is listed.
    <Fact>
    Public Sub Verify_SalaryMain_ChecksBottomRow()
        VerifyEdited(TypeExcel3, Sub(x)
                                     x.Worksheet(T(31610)).Cell(31, 2).SetValue("2019-20")
                                     x.Worksheet(T(31610)).Cell(32, 2).SetValue(T(15050))
                                     Dim m = x.AddWorksheet("Main")
                                     m.Cell(3, 1).SetValue("1") : m.Cell(3, 4).SetValue("N1")
                                     m.Cell(4, 4).SetValue("N2")
                                 End Sub,
                     Sub(f, d) Assert.Contains("Main|4||" & T(69557) & "|A4|No data", Errors(f)))
    End Sub

    ' Generate the text file behind the gate (a year tier set), after a clean verification: New1DataPinFy
    ' reads the deductee rows to the end with no message (its message pump, CoWaitForMultipleHandles,
    ' runs here); GetTextdata, given the path the save dialog would give, writes the file header (the
    ' deductor's TAN in field 7).
    <Fact>
    Public Sub Generate_WritesFileHeader()
        Dim wb = Workbook(badDate:=False)
        Dim txt = Path.Combine(TestFiles.NewDir(), "return.txt")
        Ui.Run(Sub()
                   Using d As New Dialogs()
                       Dim f = MainWindow.Open(wb, "", TypeExcel)
                       Dim wasInitialized = Activation.LicenseValidator.IsInitialized
                       Dim wasSecure = Activation.LicenseValidator.IsSecureChannel
                       Dim oldStatus = Activation.AppStartup.StatusText
                       Try
                           Activation.LicenseValidator.IsInitialized = True
                           Activation.LicenseValidator.IsSecureChannel = True
                           f.VerifyData_Brasatia_ETDS()
                           Assert.Empty(Errors(f))
                           f.GetType().GetMethod("New1DataPinFy", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, Nothing)
                           Assert.Empty(d.Seen)
                           Activation.AppStartup.StatusText = txt
                           Try
                               f.GetTextdata()
                           Catch
                               ' Past the header it stops at a hidden string.
                           End Try
                           Activation.LicenseValidator.LogWriter.Close()
                           Dim header = File.ReadAllLines(txt).First().Split(ControlChars.Tab)
                           Assert.Equal({"1", "1", T(84188), T(34647)}, header.Take(4))
                           Assert.Equal("12345", header(7))
                       Finally
                           Activation.LicenseValidator.IsInitialized = wasInitialized
                           Activation.LicenseValidator.IsSecureChannel = wasSecure
                           Activation.AppStartup.StatusText = oldStatus
                           MainWindow.Close(f)
                       End Try
                   End Using
               End Sub)
    End Sub

    ' The deductee rows read for the text file (New1DataPinFy) with a 12-digit number in column AX of
    ' the second row: the read stops there with its error and still ends its batch update.
    <Fact>
    Public Sub Generate_ReadErrorEndsBatchUpdate()
        Dim wb = Workbook(badDate:=False)
        Using x As New ClosedXML.Excel.XLWorkbook(wb)
            x.Worksheet(T(30733)).Cell(4, 50).SetValue("123456789012")
            x.Save()
        End Using
        MainWindow.Use(wb, "", TypeExcel, Sub(f, d)
            f.GetType().GetMethod("New1DataPinFy", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, Nothing)
            Ui.Pump(200)
            Assert.Single(d.Seen)
            Assert.False(CType(f.SpreadsheetControl1.Document, DevExpress.Utils.IBatchUpdateable).IsUpdateLocked)
        End Sub)
    End Sub

    ' Verify behind the gate, S18055 return: ValidateWorksheetData leaves the user's quarter and
    ' month-end cells (F, G, N) of Sheet2's rows as they are; with B4 blank and B5 filled it marks B4
    ' and skips the checks. Sheet2 ends protected again either way.
    <Fact>
    Public Sub Verify_Sheet2KeepsCellsAndProtection()
        Dim wb = TestWorkbook.Create(Path.Combine(TestFiles.NewDir(), "return.xlsm"))
        Using x As New ClosedXML.Excel.XLWorkbook(wb)
            Dim s = x.AddWorksheet("Sheet2")
            For r = 3 To 5
                For Each cv In {"A=" & r, "B=X", "C=ABCPE000" & r & "F", "D=NAME" & r, "F=01/04/2019", "G=30/06/2019", "N=30/04/2019"}
                    s.Cell(r, cv.Split("="c)(0)).SetValue(cv.Split("="c)(1))
                Next
            Next
            s.Protect("wbt")
            x.AddWorksheet("Sheet10").Cell(4, 1).SetValue("1")
            x.Save()
        End Using
        MainWindow.Use(wb, "", TypeExcel3, Sub(f, d)
            Dim validate = Sub() f.GetType().GetMethod("ValidateWorksheetData", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, Nothing)
            Dim s2 = f.SpreadsheetControl1.Document.Worksheets("Sheet2")
            validate()
            For r = 2 To 4
                Assert.Equal({"01/04/2019", "30/06/2019", "30/04/2019"}, {5, 6, 13}.Select(Function(c) s2.Cells(r, c).DisplayText))
            Next
            Assert.True(s2.IsProtected)
            s2.Cells(3, 1).SetValue("")
            validate()
            Assert.Equal("Text", s2.Cells(3, 1).DisplayText)
            Assert.True(s2.IsProtected)
            Assert.Empty(d.Seen)
        End Sub)
    End Sub

    ' Generate the text file behind the gate, S18055 return of 2018 or later: ImportWorksheetRows4
    ' stops on the first row of S67152 here (a column it names in plain text is not in the table),
    ' shows the error and still ends its batch update.
    <Fact>
    Public Sub Generate_StoppedImportEndsBatchUpdate()
        Dim wb = TestWorkbook.Create(Path.Combine(TestFiles.NewDir(), "return.xlsm"))
        Using x As New ClosedXML.Excel.XLWorkbook(wb)
            x.AddWorksheet(T(67152)).Cell(3, 1).SetValue("1")
            x.Save()
        End Using
        MainWindow.Use(wb, "", TypeExcel3, Sub(f, d)
            f.GetType().GetMethod("ImportWorksheetRows4", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, Nothing)
            Assert.Contains("'ID'", d.Seen.Single())
            Assert.False(CType(f.SpreadsheetControl1.Document, DevExpress.Utils.IBatchUpdateable).IsUpdateLocked)
        End Sub)
    End Sub

    ' Generate the text file behind the gate, the header read from the deductor sheet: the second layout
    ' keeps a currency code written as text (B37), and the marker layouts take the date from its own
    ' cell (C31), not cut down from the text below it (C32).
    <Fact>
    Public Sub Generate_HeaderKeepsCurrencyCodeAndDate()
        MainWindow.Use(TestWorkbook.Create(Path.Combine(TestFiles.NewDir(), "return.xlsm")), "", TypeExcel, Sub(f, d)
            Dim load = Sub(name As String) f.GetType().GetMethod(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, Nothing)
            Dim doc = f.SpreadsheetControl1.Document
            doc.Worksheets(T(32446)).Cells(36, 1).SetValue("INR")
            load("ImportSheet")
            Assert.Equal("INR", Activation.AppStartup.ActiveWorkItem.Currency)
            For Each reader In {(T(32446), "(89)", "ImportSheet"), (T(31610), T(82461), "LoadSpreadsheetData"), (T(31610), T(82461), "ImportSpreadsheetValues")}
                Dim s = doc.Worksheets(reader.Item1)
                s.Cells(1, 2).SetValue(reader.Item2) : s.Cells(30, 2).SetValue("2019-20") : s.Cells(31, 2).SetValue("2020-21")
                For r = 33 To 36
                    s.Cells(r, 2).SetValue("0")
                Next
                load(reader.Item3)
                Assert.Equal("2019-20", Activation.AppStartup.ActiveWorkItem.Date)
            Next
        End Sub)
    End Sub

    ' Generate the text file: the last challan's row is copied for the export with a blank quantity
    ' cell (AA) read as 0.
    <Fact>
    Public Sub Generate_LastIndocRecordTakesBlankQuantity()
        MainWindow.Use(TestWorkbook.Create(Path.Combine(TestFiles.NewDir(), "return.xlsm")), "", TypeExcel, Sub(f, d)
            f.GetType().GetMethod("LoadLastIndocRecord", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, Nothing)
            Assert.Equal("1", Activation.AppStartup.BatchItems(0).Indoc_Index_number)
            Assert.Equal(0.0, Activation.AppStartup.BatchItems(0).Quantity)
        End Sub)
    End Sub

    ' Form type S18055 with the salary details, 2019-20: Main's column X (index 23) is written with
    ' U + V less W + X, so 500, 300 and 100 with X blank give 700, not 0.
    <Fact>
    Public Sub Verify_SalaryMain_Column23TakesTheDifference()
        VerifyEdited(TypeExcel3, SalaryRow("Main", "2019-20", 21, "500", 22, "300", 23, "100"),
                     Sub(f, d) Assert.Equal(700.0, Val(Cell(f, "Main", 2, 23))))
    End Sub

    ''' <summary>Workbook() as an S18055 return of the given year with the salary details: row 3 of
    ''' the given sheet holds one deductee, plus the given cells as 1-based column, text.</summary>
    Private Shared Function SalaryRow(sheet As String, year As String, ParamArray cells As Object()) As Action(Of ClosedXML.Excel.XLWorkbook)
        Return Sub(x)
                   x.Worksheet(T(31610)).Cell(31, 2).SetValue(year)
                   x.Worksheet(T(31610)).Cell(32, 2).SetValue(T(15050))
                   Dim m = x.AddWorksheet(sheet)
                   m.Cell(3, 1).SetValue("1") : m.Cell(3, 4).SetValue("N1")
                   For i = 0 To cells.Length - 2 Step 2
                       m.Cell(3, CInt(cells(i))).SetValue(CStr(cells(i + 1)))
                   Next
               End Sub
    End Function

    ''' <summary>SalaryRow on the Details sheet of 2016-17: one checked DEDUCTION row (BH3, AZ3).</summary>
    Private Shared Function DetailsRow(ParamArray cells As Object()) As Action(Of ClosedXML.Excel.XLWorkbook)
        Return SalaryRow("Details", "2016-17", {60, "Verify Salary Calculate", 52, "DEDUCTION"}.Concat(cells).ToArray())
    End Function

    ' A month column of a DEDUCTION row holding "Monthly" (BA3) is cleared and not listed as an error.
    <Fact>
    Public Sub Verify_SalaryDetails_ClearsMonthlyMonth()
        VerifyEdited(TypeExcel3, DetailsRow(53, "Monthly"), Sub(f, d)
                                                                Assert.Equal("", Cell(f, "Details", 2, 52))
                                                                Assert.False(Red(f, "Details", 2, 52))
                                                                Assert.DoesNotContain(Errors(f), Function(e) e.Contains("|BA3|"))
                                                            End Sub)
    End Sub

    ' The Details check (verifySalaryNew) on a row whose number of days (AG3) is too large for an
    ' Integer: it stops with its message and still ends its batch update.
    <Fact>
    Public Sub Verify_SalaryDetails_ErrorEndsBatchUpdate()
        Dim wb = Workbook(badDate:=False)
        Using x As New ClosedXML.Excel.XLWorkbook(wb)
            DetailsRow(33, "99999999999")(x)
            x.Save()
        End Using
        MainWindow.Use(wb, "", TypeExcel3, Sub(f, d)
            Activation.AppStartup.DataSheet = f.SpreadsheetControl1.Document.Worksheets(T(31610))
            f.verifySalaryNew()
            Assert.True(d.Saw("overflow"))
            Assert.False(CType(f.SpreadsheetControl1.Document, DevExpress.Utils.IBatchUpdateable).IsUpdateLocked)
        End Sub)
    End Sub

    ' Verify behind the gate for a deductor of type S96928 (S32446 B17) with no total on Book Entry:
    ' the blank B53 is marked red and listed with its own cell.
    <Fact>
    Public Sub Verify_ListsBlankRow53()
        VerifyEdited(TypeExcel, Sub(x)
                                    x.Worksheet(T(32446)).Cell(17, 2).SetValue(T(96928))
                                    x.AddWorksheet("Book Entry")
                                End Sub,
                     Sub(f, d)
                         Assert.Equal({T(32446) & "|53||" & T(66651) & "|B53|" & T(21330)}, Errors(f))
                         Assert.True(Red(f, T(32446), 52, 1))
                     End Sub)
    End Sub

    ' Verify behind the gate, form type S29157, with the year typed as FY19-20 (S31610 B30): the
    ' checks stop at the year with nothing listed, and the error is shown, not only logged, so the
    ' run does not pass as clean.
    <Fact>
    Public Sub Verify_ShowsErrorThatStopsIt()
        VerifyEdited(T(29157), Sub(x) x.Worksheet(T(31610)).Cell(30, 2).SetValue("FY19-20"),
                     Sub(f, d) Assert.Contains(d.Seen, Function(s) s.StartsWith("ExcelTestVB: ") AndAlso s.Contains("""FY19""")))
    End Sub

    ' Generate the text file behind the gate: three line builders meet a blank cell. The section
    ' header (BuildSectionReport) a blank date in S31610 B31, the deductee lines (BuildReportText3)
    ' a blank date in column S57935, the cheque lines (BuildReportText2) a blank year. Each shows
    ' the error instead of leaving its lines out unseen. A deductee line whose tax (S23811) is blank
    ' is written with 0.00, as its other amounts are.
    <Fact>
    Public Sub Generate_BuilderErrorsAreShown()
        MainWindow.Use(Workbook(badDate:=False), "", TypeExcel, Sub(f, d)
            Dim flags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
            Dim run = Function(name As String, args As Object()) f.GetType().GetMethods(flags).Single(Function(m) m.Name = name AndAlso m.GetParameters().Length = args.Length).Invoke(f, args)
            Dim txt = Path.Combine(TestFiles.NewDir(), "return.txt")
            Dim oldSheet = Activation.AppStartup.DataSheet, oldYear = Activation.AppStartup.VersionText, oldWriter = Activation.LicenseValidator.LogWriter
            Dim rows As New DataTable()
            For Each n In {15639, 58298, 53621, 24119, 57694, 57719, 58553, 57781, 57764, 57820, 23733, 52717, 58095, 85893, 23811,
                           53457, 57892, 57849, 57935, 58144, 58011, 57978, 58329, 59163, 59204, 52677, 58709, 59052, 59089, 59126, 59263}
                rows.Columns.Add(T(n)).DefaultValue = ""
            Next
            Dim r = rows.Rows.Add()
            r(T(15639)) = "0" : r(T(58298)) = "0" : r(T(53621)) = T(52093)
            Try
                f.GetType().GetField("_sourceTable", flags).SetValue(f, New DataTable())
                Activation.AppStartup.DataSheet = f.SpreadsheetControl1.Document.Worksheets(T(31610))
                Activation.AppStartup.DataSheet.Cells(30, 1).SetValue("")
                Assert.Null(run("BuildSectionReport", {1.0, New String() {"A"}}))
                Assert.Contains("'Date'", d.Seen.Single())
                f.GetType().GetField("_sourceTable", flags).SetValue(f, rows)
                f.GetType().GetField("_c5Rows", flags).SetValue(f, rows.Select("1 = 0"))
                Activation.LicenseValidator.LogWriter = New StreamWriter(txt)
                Assert.Null(run("BuildReportText3", {1.0, 1.0, "2019", 0.0}))
                Assert.Contains("'Date'", d.Seen.Last())
                r(T(57935)) = "05/04/2019"
                Assert.Equal("", run("BuildReportText3", {1.0, 1.0, "2019", 0.0}))
                Activation.LicenseValidator.LogWriter.Close()
                Assert.Equal("0.00", File.ReadAllLines(txt).Single().Split({Activation.TextHelper.Delimiter()}, StringSplitOptions.None)(18))
                Dim cheque As New DataTable()
                For Each c As String In {"chrDirtyChq", "chrDirectorChq", "cbFilingFor"}
                    cheque.Columns.Add(c)
                Next
                Activation.AppStartup.VersionText = ""
                Assert.Null(run("BuildReportText2", {5.0, "M", "T", "S", cheque.Rows.Add("100", "", "Q4")}))
                Assert.Contains("'Double'", d.Seen.Last())
                Assert.Equal(3, d.Seen.Count)
            Finally
                Activation.AppStartup.DataSheet = oldSheet
                Activation.AppStartup.VersionText = oldYear
                Activation.LicenseValidator.LogWriter = oldWriter
            End Try
        End Sub)
    End Sub

    ' Generate the text file behind the gate: a detail line that cannot be built (BuildReport2, a
    ' blank reference number) names the challan the lines are built for, not a stored section picked
    ' by the batch's line count.
    <Fact>
    Public Sub Generate_LineErrorNamesItsChallan()
        Dim wb = TestWorkbook.Create(Path.Combine(TestFiles.NewDir(), "return.xlsm"))
        Using x As New ClosedXML.Excel.XLWorkbook(wb)
            x.AddWorksheet("TDS").Cell(1, 1).SetValue("1")
            x.Save()
        End Using
        Dim oldSections = Activation.AppStartup.HistorySections
        MainWindow.Use(wb, "", TypeExcel, Sub(f, d)
            Dim flags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
            Dim t As New Data.DataTable()
            For Each c As String In {"DeducteeCode", "UnitId", "Salary", "Utype", "DeducteeRefNum"}
                t.Columns.Add(c)
            Next
            t.Rows.Add("7", "1", "0", "R", "")
            f.GetType().GetField("_sourceTable", flags).SetValue(f, t)
            Dim other(0) As Activation.RowCounter.SheetRow
            other(0).ChallanNo = "99" : other(0).ChallanDate = "01/01/2000"
            Activation.AppStartup.HistorySections = other
            Try
                f.GetType().GetMethod("BuildReport2", flags, Nothing, {GetType(Double), GetType(Double), GetType(String), GetType(Double), GetType(String)}, Nothing).
                    Invoke(f, {7.0, 1.0, "2019", 1.0, "05/04/2019"})
                Ui.Pump(200)
                Assert.Contains("Challan No 7Challan Date 05/04/2019", d.Seen.Single())
            Finally
                Activation.AppStartup.HistorySections = oldSections
            End Try
        End Sub)
    End Sub

    ' The batch rows matched by transaction code (SumMatchingRows), a batch of one matching row: the
    ' row is copied and its tax counted, as each matching row of a longer batch is.
    <Fact>
    Public Sub SingleMatchingBatchRow_IsCopied()
        Dim old = {Activation.AppStartup.BatchItems, Activation.AppStartup.SummaryItems}
        Dim oldTax = Activation.AppStartup.TaxSections
        Ui.Run(Sub()
                   Using f As New Global.ExcelTestVB.Frm_ExcelUtility()
                       Dim one(0) As Activation.RowCounter.Record
                       one(0).TransactionCode = T(50190) : one(0).TaxAmount = "250"
                       Activation.AppStartup.BatchItems = one
                       Activation.AppStartup.SummaryItems = Nothing
                       Activation.AppStartup.TaxSections = New Activation.RowCounter.SheetRow() {}
                       Try
                           f.GetType().GetMethod("SumMatchingRows", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, Nothing)
                           Assert.Equal("250", Activation.AppStartup.SummaryItems?(0).TaxAmount)
                       Finally
                           Activation.AppStartup.BatchItems = old(0) : Activation.AppStartup.SummaryItems = old(1)
                           Activation.AppStartup.TaxSections = oldTax
                       End Try
                   End Using
               End Sub)
    End Sub

    ' Generate the text file behind the gate: a blank amount is written as 0.00, as the line's other
    ' amounts are, instead of stopping the whole build. The tax, subtotal and rate of a deductee line
    ' of type S52093 (getFinalString), and the price of an E row (BuildReport) and of a head S34644
    ' row (BuildReportText2, BuildExcelReport). The three price builders are read at their price
    ' field: the rest of their lines needs cells these rows leave out, and stops with its message.
    <Fact>
    Public Sub Generate_BlankAmountsBecomeZero()
        MainWindow.Use(Workbook(badDate:=False), "", TypeExcel, Sub(f, d)
            Dim flags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
            Dim zero = "0.00" & Activation.TextHelper.Separator()
            Dim price = Function(name As String) As Object
                            f.GetType().GetField("PriceValue", flags).SetValue(f, Nothing)
                            f.GetType().GetMethod(name, flags, Nothing, {GetType(Double).MakeByRefType(), GetType(String)}, Nothing).Invoke(f, {0.0, "H"})
                            Return f.GetType().GetField("PriceValue", flags).GetValue(f)
                        End Function
            Dim rows As New DataTable()
            For Each c As String In New String() {"Section1", "codeOf", "panOfDeductee", "dedDOB", "dedBranch", "BTDateOfReceipt", "ordrefdate"}.Concat(
                          {15639, 53621, 57694, 57719, 58553, 57781, 57764, 57820, 23733, 52717, 58095, 58588, 23811, 53457, 57849,
                           57935, 58144, 58011, 57978, 58329, 52677, 53820, 54293}.Select(Function(n) T(n)))
                rows.Columns.Add(c).DefaultValue = ""
            Next
            Dim r = rows.Rows.Add()
            r("codeOf") = "E" : r("BTDateOfReceipt") = "05/04/2019" : r("ordrefdate") = "05/04/2019"
            r(T(53621)) = T(52093) : r(T(57935)) = "05/04/2019"
            Dim one(0) As Activation.RowCounter.SalaryRow
            one(0).strTDSHead = T(34644) : one(0).Type1 = T(34644) : one(0).strName = "" : one(0).Status = ""
            one(0).strFromDate = "05/04/2019" : one(0).strToDate = "05/04/2019" : one(0).FromDate = "05/04/2019" : one(0).ToDate = "05/04/2019"
            Dim oldWriter = Activation.LicenseValidator.LogWriter
            Try
                f.GetType().GetField("_sourceTable", flags).SetValue(f, rows)
                f.GetType().GetField("_resultTable", flags).SetValue(f, rows)
                f.GetType().GetField("_c5Rows", flags).SetValue(f, rows.Select("1 = 0"))
                f.GetType().GetField("_rows", flags).SetValue(f, one)
                Activation.LicenseValidator.LogWriter = New StreamWriter(Stream.Null)
                f.GetType().GetMethod("getFinalString", flags).Invoke(f, {0.0, 0.0, "2012", 0.0})
                Dim line = DirectCast(f.GetType().GetField("_currentChallan", flags).GetValue(f), Activation.RowCounter.ChallanRecord)
                Assert.Equal({"0.00", "0.00", "0.00"}, {line.Tax, line.Subtotal, line.Rate})
                Assert.Equal({zero, zero, zero}, {price("BuildReport"), price("BuildReportText2"), price("BuildExcelReport")})
            Finally
                Activation.LicenseValidator.LogWriter = oldWriter
            End Try
        End Sub)
    End Sub

    ' The 2013-2017 archive sheet (S29663) read into the salary records (ImportWorksheetRows): the
    ' total of columns 9 and 10 comes from the amounts, not from their display with digit grouping.
    <Fact>
    Public Sub ArchiveRows_GroupedAmountsSumWhole()
        MainWindow.Use(TestWorkbook.Create(Path.Combine(TestFiles.NewDir(), "return.xlsm")), "", TypeExcel3, Sub(f, d)
            Dim s = f.SpreadsheetControl1.Document.Worksheets(T(29663))
            s.Cells(2, 3).SetValue("X") : s.Cells(2, 59).SetValue(T(28199))
            s.Cells(2, 9).SetValue(125000.0) : s.Cells(2, 10).SetValue(5000.0)
            s.Range("J3:K3").NumberFormat = "#,##0"
            f.GetType().GetMethod("ImportWorksheetRows", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, Nothing)
            Dim rows = CType(f.GetType().GetField("_rows", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(f), Activation.RowCounter.SalaryRow())
            Assert.Equal(130000.0, rows(0).total_PFF)
        End Sub)
    End Sub

    ' Details, ADDITION rows with 2 entries declared (AG3, AQ3): a third entry typed anyway (AL3,
    ' AV3) is listed and the empty fourth (AX3) is not required. With 3 declared, the third entries
    ' pass and a fourth entry typed anyway (AN3, AX3) is listed.
    <Fact>
    Public Sub Verify_SalaryDetails_EntriesFollowTheirCount()
        VerifyEdited(TypeExcel3, DetailsRow(32, "ADDITION", 33, "2", 34, "1234567", 35, "100", 36, "1234567", 37, "100", 38, "1234567", 39, "100",
                                            42, "ADDITION", 43, "2", 44, "1234567", 45, "100", 46, "1234567", 47, "100", 48, "1234567", 49, "100"),
                     Sub(f, d)
                         Dim listed = Function(a As String) Errors(f).Any(Function(e) e.Contains("|" & a & "|"))
                         Assert.True(listed("AL3")) : Assert.True(listed("AV3")) : Assert.False(listed("AX3"))
                         Dim s = f.SpreadsheetControl1.Document.Worksheets("Details")
                         For Each cv In {(32, "3"), (39, "1234567"), (40, "100"), (42, "3"), (49, "1234567"), (50, "100")}
                             s.Cells(2, cv.Item1).SetValue(cv.Item2)
                         Next
                         VerifyBehindGate(f)
                         Assert.True(listed("AN3")) : Assert.True(listed("AX3")) : Assert.False(listed("AL3")) : Assert.False(listed("AV3"))
                     End Sub)
    End Sub

    ' The Main check of 2018 on (verifySalaryNew_2018_Old): with counts of 2 in BM3 and BW3, the filled
    ' third and fourth entries BR3, BT3 and CB3 are listed as surplus.
    <Fact>
    Public Sub Verify_SalaryMain_ListsEntriesBeyondTheCount()
        VerifyEdited(TypeExcel3, SalaryRow("Main", "2019-20", 64, "Resident Individual", 65, "2", 70, "1234567", 72, "1234567",
                                           74, "Resident Individual", 75, "2", 80, "1234567"),
                     Sub(f, d)
                         For Each a In {"BR3", "BT3", "CB3"}
                             Assert.Contains(Errors(f), Function(e) e.Contains("|" & a & "|"))
                         Next
                     End Sub)
    End Sub
End Class
