' Jobs 6-7 and 23-25 of shared/JOBS.md: re-validation, ADP, file merger, demo videos, recent files.
Public Class ToolJobsTests

    ''' <summary>
    ''' Like TestSupport's Dialogs (file dialogs get the queued Files in turn), but the program's own
    ''' modal window (of type own) is not answered: it gets the queued Steps, one a tick, while the
    ''' dialogs they open are answered.
    ''' </summary>
    Private NotInheritable Class Driver
        Implements IDisposable
        Public ReadOnly Seen As New List(Of String)
        Public ReadOnly Steps As New Queue(Of Action(Of Form))
        Public ReadOnly Files As New Queue(Of String)
        Private ReadOnly _own As Type
        Private ReadOnly _known As New HashSet(Of Form)
        Private _stepping As Boolean
        Private WithEvents _timer As New Timer With {.Interval = 150}

        Public Sub New(own As Type)
            _own = own
            _timer.Start()
        End Sub

        Public Function Saw(part As String) As Boolean
            Return Seen.Any(Function(s) s.Contains(part))
        End Function

        Private Sub Tick(sender As Object, e As EventArgs) Handles _timer.Tick
            Dim top = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(x) x.Visible AndAlso x.Modal)
            If top Is Nothing Then Return
            If _own IsNot Nothing AndAlso _own.IsInstanceOfType(top) Then
                If _stepping OrElse Steps.Count = 0 Then Return
                _stepping = True
                Dim s = Steps.Dequeue()
                ' Run outside the tick: Mono doesn't fire a timer again while its Tick runs.
                top.BeginInvoke(Sub()
                                    Try
                                        s(top)
                                    Finally
                                        _stepping = False
                                    End Try
                                End Sub)
                Return
            End If
            Dim fi = top.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            If _known.Add(top) Then Seen.Add(top.GetType().Name & " " & top.Text & ": " & If(fi IsNot Nothing, CStr(fi.GetValue(top)), ""))
            Dim all = Tree(top)
            If Files.Count > 0 AndAlso top.GetType().FullName.Contains("CommonDialog") Then
                all.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = Files.Dequeue()
            End If
            Dim b = {"OK", "Yes", "Open", "Save"}.Select(Function(n) all.OfType(Of Button)().FirstOrDefault(Function(x) x.Visible AndAlso x.Text.Replace("&", "") = n)).FirstOrDefault(Function(x) x IsNot Nothing)
            If b IsNot Nothing Then b.PerformClick() Else top.Close()
        End Sub

        Private Shared Function Tree(c As Control) As List(Of Control)
            Dim l As New List(Of Control)
            For Each x As Control In c.Controls
                l.Add(x) : l.AddRange(Tree(x))
            Next
            Return l
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            _timer.Stop() : _timer.Dispose()
        End Sub
    End Class

    ''' <summary>Opens the main window on a fresh workbook, runs body, closes the window.</summary>
    Private Shared Sub WithMain(body As Action(Of Global.ExcelTestVB.Frm_ExcelUtility), Optional workbook As String = Nothing)
        Dim f = MainWindow.Open(If(workbook, TestWorkbook.Create(Path.Combine(TestFiles.NewDir(), "return.xlsm"))), "", TypeExcel3)
        Try
            body(f)
        Finally
            MainWindow.Close(f)
        End Try
    End Sub

    ' A return in the layout FrmFileMerger reads (FrmFileMerger.Records.vb): header, batch of voucher code
    ' S17449 (field 3 challan count, 46 total), then challans and their deductees.
    Private Shared Function MergerReturn(path As String, challans As Integer) As String
        Dim r = New ReturnFile(TypeExcel3).Header().Add(T(234), 50, 3, challans, 4, TypeExcel3, 5, T(17449), 46, 5000 * challans)
        For c = 1 To challans
            r.Challan(c, 5000).Deductee(1, "DEDUCTEE " & c, 100)
        Next
        Return r.Save(path)
    End Function

    ' Job 23: the merger refuses two files of different types, then merges two .TDS returns: header,
    ' batch with the challan counts summed, file 1's records, file 2's records numbered on from them.
    <Fact>
    Public Sub FileMerger_MergesTwoReturns()
        Dim dir = TestFiles.NewDir()
        Dim a = MergerReturn(Path.Combine(dir, "a.TDS"), 2), b = MergerReturn(Path.Combine(dir, "b.TDS"), 1)
        Dim other = MergerReturn(Path.Combine(dir, "b.txt"), 1), merged = Path.Combine(dir, "merged.tds")
        Ui.Run(Sub()
                   Using d As New Driver(GetType(Global.ExcelTestVB.FrmFileMerger))
                       For Each x In {a, other, b, merged}
                           d.Files.Enqueue(x)
                       Next
                       WithMain(Sub(f)
                                    For Each name In {"Command1", "Command2", "cmdMerge", "Command2", "cmdMerge"}
                                        Dim n = name
                                        d.Steps.Enqueue(Sub(m) CType(m.Controls.Find(n, True)(0), Button).PerformClick())
                                    Next
                                    d.Steps.Enqueue(Sub(m) m.Close())
                                    MainWindow.Click(f.FileMergingToolStripMenuItem)
                                End Sub)
                       Assert.True(d.Saw("Both Files must have same type"), String.Join("; ", d.Seen))
                       Assert.True(d.Saw("Merge Successfully Completed"), String.Join("; ", d.Seen))
                   End Using
               End Sub)
        Dim sep = Activation.TextHelper.FieldSeparator()
        Dim la = File.ReadAllLines(a), lb = File.ReadAllLines(b)
        Dim setField = Function(l As String, i As Integer, v As String)
                        Dim x = l.Split({sep}, StringSplitOptions.None)
                        x(i) = v
                        Return String.Join(sep, x)
                       End Function
        Dim expected = {setField(la(0), 8, "1"), setField(la(1), 3, "3")}.ToList()
        expected.AddRange(la.Skip(2))
        expected.AddRange(lb.Skip(2).Select(Function(l, i) CStr(7 + i) & l.Substring(l.IndexOf(sep))))
        Assert.Equal(expected, File.ReadAllLines(merged))
    End Sub

    ' Job 24: without the video (Invoice.wmv beside the program) the form offers the download and
    ' Frm_DownloadVideo runs it: its address is https, which DownloadVideo tries as a file copy (only
    ' "http://" goes to the web), so it fails and the user closes the window. With the video present
    ' the player is given it and plays.
    <Fact>
    Public Sub DemoVideos_OfferDownloadOrPlay()
        Ui.Run(Sub()
                   Dim video = Path.Combine(Application.StartupPath, "Invoice.wmv")
                   Using d As New Driver(Nothing)
                       WithMain(Sub(f)
                                    MainWindow.Click(f.EnglishDemoMenuItem)
                                    Dim v = Global.Activation.AppStartup.VideoForm
                                    Assert.True(d.Saw("does Not contains demo videos"), String.Join("; ", d.Seen))
                                    Assert.True(d.Saw("Frm_DownloadVideo"), String.Join("; ", d.Seen))
                                    Assert.Equal("", v.AxWindowsMediaPlayer1.URL)
                                    v.Close()
                                    Try
                                        Using s = File.Create(video)
                                            s.SetLength(24233801)
                                        End Using
                                        MainWindow.Click(f.HindiDemoMenuItem)
                                        v = Global.Activation.AppStartup.VideoForm
                                        Assert.Equal(video, v.AxWindowsMediaPlayer1.URL.Replace("\", "/"))
                                        v.Close()
                                    Finally
                                        File.Delete(video)
                                    End Try
                                End Sub)
                   End Using
               End Sub)
    End Sub

    ' Job 25: the recent-file list shows the open workbook; Open reloads it over unsaved changes.
    <Fact>
    Public Sub RecentFiles_ReopensWorkbook()
        Dim wb = TestWorkbook.Create(Path.Combine(TestFiles.NewDir(), "return.xlsm"))
        Ui.Run(Sub()
                   Using d As New Driver(GetType(Global.ExcelTestVB.RecentFileList))
                       WithMain(Sub(f)
                                    f.SpreadsheetControl1.Document.Worksheets(TestWorkbook.ChallanSheet).Cells(3, 0).SetValue("changed")
                                    Dim listed As Object = Nothing
                                    d.Steps.Enqueue(Sub(r)
                                                        Dim l = CType(r, Global.ExcelTestVB.RecentFileList)
                                                        listed = l.lstFiles.SelectedItem
                                                        l.btnOpen.PerformClick()
                                                    End Sub)
                                    Try
                                        MainWindow.Click(f.RecentFilesToolStripMenuItem1)
                                    Finally
                                        Global.Activation.AppStartup.IsStarted = False
                                        Global.ExcelTestVB.MdlMain.IsOpenfromRecentfile = False
                                    End Try
                                    Assert.Equal(wb, listed)
                                    Assert.Equal("1", TestWorkbook.Cell(f, TestWorkbook.ChallanSheet, 3, 0))
                                End Sub, wb)
                   End Using
               End Sub)
    End Sub

    ''' <summary>A fresh workbook with one more sheet holding the year ("2019-20") in column B of yearRow.</summary>
    Private Shared Function WorkbookWith(dir As String, sheet As String, yearRow As Integer) As String
        Dim p = TestWorkbook.Create(Path.Combine(dir, "return.xlsm"))
        Using x As New ClosedXML.Excel.XLWorkbook(p)
            x.AddWorksheet(sheet).Cell(yearRow, 2).SetValue("2019-20")
            x.Save()
        End Using
        Return p
    End Function

    ''' <summary>Writes a file the code looks for outside the test folder (at the system root); body; removes it.</summary>
    Private Shared Sub WithRootFile(file As String, text As String, body As Action)
        Dim dir = Path.GetDirectoryName(file), made = Not Directory.Exists(dir)
        Directory.CreateDirectory(dir)
        IO.File.WriteAllText(file, text)
        Try
            body()
        Finally
            IO.File.Delete(file)
            If made Then Directory.Delete(dir)
        End Try
    End Sub

    ' Job 6: re-validation reads the validator's ini (FVU\FVU_EXE.ini at the system root), asks for the
    ' file to validate and the CPJ, keeps the CPJ's path on the TDS sheet and starts the validator
    ' (TFiles.exe in the ini's folder). That start stops on a hidden string: the arguments' closing
    ' quote would come from S90926, and Mono refuses to start with an unfinished quote.
    <Fact>
    Public Sub ReValidate_ReadsSettingsAndAsksForFiles()
        Dim dir = TestFiles.NewDir()
        Dim wb = WorkbookWith(dir, "TDS", 30)
        Dim ret = ReturnFile.Sample(TypeExcel3, 1, 1).Save(Path.Combine(dir, "return.txt"))
        Dim cpj = Path.Combine(dir, "month.CPJ")
        File.WriteAllText(cpj, "")
        File.Copy(Path.Combine(ChildProgram.BinDir, "TFiles.exe"), Path.Combine(dir, "TFiles.exe"))
        Dim mark = AppLog.Mark()
        WithRootFile("/FVU/FVU_EXE.ini", dir & "/" & T(90307) & vbCrLf,
                     Sub() Ui.Run(Sub()
                                      Global.Activation.AppStartup.StatusText = Nothing
                                      Using d As New Driver(Nothing)
                                          d.Files.Enqueue(ret) : d.Files.Enqueue(cpj)
                                          WithMain(Sub(f)
                                                       MainWindow.Click(f.btnReValidate)
                                                       Assert.Equal(cpj, TestWorkbook.Cell(f, "TDS", 15, 5))
                                                   End Sub, wb)
                                          Assert.Empty(d.Files)
                                      End Using
                                  End Sub))
        Assert.Contains(T(90619) & dir & "/" & T(90307), AppLog.Since(mark))
    End Sub

    ' Job 7: ADP finds the mapping workbook in the data folder the settings file names (S61387 at the
    ' system root, read by GetLicenseFilePath), the mapping file named by the last text file's path,
    ' the year on "Sheet 1", and starts the designer beside the mapping workbook (the stand-in) with
    ' its comma-separated arguments.
    <Fact>
    Public Sub ADP_StartsDesigner()
        Dim dir = TestFiles.NewDir()
        Dim wb = WorkbookWith(dir, "Sheet 1", 29)
        Dim data = Path.Combine(dir, "data"), mapping = Path.Combine(dir, "return" & ChrW(17431) & ".txt")
        Directory.CreateDirectory(data)
        File.WriteAllText(Path.Combine(data, "TDS Online Return Status.xlsx"), "")
        File.WriteAllText(mapping, "")
        Dim designer = Path.Combine(data, "TDS Online Return Status.xlsxDesigner.exe")
        File.Copy(Path.Combine(ChildProgram.BinDir, "TFiles.exe"), designer)
        WithRootFile("/" & T(61387), data & ChrW(8234) & vbCrLf,
                     Sub() Ui.Run(Sub()
                                      Using d As New Driver(Nothing)
                                          WithMain(Sub(f)
                                                       ' The text file the export wrote last (job 5, behind the licence gate).
                                                       Global.Activation.AppStartup.StatusText = mapping
                                                       MainWindow.Click(f.ADPToolStripMenuItem)
                                                   End Sub, wb)
                                          Assert.Empty(d.Seen)
                                      End Using
                                  End Sub))
        Ui.Run(Sub() Ui.PumpUntil(Function() File.Exists(designer & ".log"), 30000))
        ' The path's last "\" (before the workbook's name) is lost to Mono's parsing of the arguments.
        Dim args = File.ReadAllText(designer & ".log").TrimEnd()
        Assert.StartsWith("0,2017,0,0,0," & mapping & "," & data, args)
        Assert.EndsWith("TDS Online Return Status.xlsx,0", args)
    End Sub

End Class
