' Re-validation, ADP, the file merger, the demo videos and the recent files.
Public Class ToolJobsTests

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

    ' File merger: the merger refuses two files of different types, then merges two .TDS returns: header,
    ' batch with the challan counts and amounts summed, file 1's records, file 2's records numbered on from them.
    <Fact>
    Public Sub FileMerger_MergesTwoReturns()
        Dim dir = TestFiles.NewDir()
        Dim a = MergerReturn(Path.Combine(dir, "a.TDS"), 2), b = MergerReturn(Path.Combine(dir, "b.TDS"), 1)
        Dim other = MergerReturn(Path.Combine(dir, "b.txt"), 1), merged = Path.Combine(dir, "merged.tds")
        Ui.Run(Sub()
                   Using d As New Dialogs() With {.Own = GetType(Global.ExcelTestVB.FrmFileMerger), .Buttons = {"OK", "Yes", "Open", "Save"}}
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
        Dim expected = {setField(la(0), 8, "1"), setField(setField(la(1), 3, "3"), 46, "15000")}.ToList()
        expected.AddRange(la.Skip(2))
        expected.AddRange(lb.Skip(2).Select(Function(l, i) CStr(7 + i) & l.Substring(l.IndexOf(sep))))
        Assert.Equal(expected, File.ReadAllLines(merged))
    End Sub

    ' Demo videos: without the video (Invoice.wmv beside the program) the form offers the download and
    ' Frm_DownloadVideo runs it: its https address goes to the web, which fails offline, so the error is
    ' shown and the window closes. With the video present the player is given it.
    <Fact>
    Public Sub DemoVideos_OfferDownloadOrPlay()
        Ui.Run(Sub()
                   Dim video = Path.Combine(Application.StartupPath, "Invoice.wmv")
                   Using d As New Dialogs()
                       WithMain(Sub(f)
                                    Dim before = Global.Activation.AppStartup.DownloadVideoForm
                                    MainWindow.Click(f.EnglishDemoMenuItem)
                                    Dim v = Global.Activation.AppStartup.VideoForm
                                    Assert.True(d.Saw("does Not contains demo videos"), String.Join("; ", d.Seen))
                                    Assert.NotSame(before, Global.Activation.AppStartup.DownloadVideoForm)
                                    Assert.Equal(3, d.Seen.Count)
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

    ' Recent files: the recent-file list shows the open workbook; Open reloads it over unsaved changes.
    <Fact>
    Public Sub RecentFiles_ReopensWorkbook()
        Dim wb = TestWorkbook.Create(Path.Combine(TestFiles.NewDir(), "return.xlsm"))
        Ui.Run(Sub()
                   Using d As New Dialogs() With {.Own = GetType(Global.ExcelTestVB.RecentFileList)}
                       WithMain(Sub(f)
                                    Dim wasStarted = Global.Activation.AppStartup.IsStarted
                                    Dim wasFromRecent = Global.ExcelTestVB.MdlMain.IsOpenfromRecentfile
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
                                        Global.Activation.AppStartup.IsStarted = wasStarted
                                        Global.ExcelTestVB.MdlMain.IsOpenfromRecentfile = wasFromRecent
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

    ' Re-validation on a machine without the validator's ini (FVU\FVU_EXE.ini at the system root):
    ' it asks for the validator and the CPJ, keeps the CPJ's path on the TDS sheet and logs the
    ' validator's start.
    <Fact>
    Public Sub ReValidate_AsksForFiles()
        Dim dir = TestFiles.NewDir()
        Dim wb = WorkbookWith(dir, "TDS", 30)
        Dim validator = Path.Combine(dir, "Tds_FVU.exe")
        Dim cpj = Path.Combine(dir, "month.CPJ")
        File.WriteAllText(validator, "")
        File.WriteAllText(cpj, "")
        Dim mark = AppLog.Mark()
        Ui.Run(Sub()
                   Dim oldStatus = Global.Activation.AppStartup.StatusText
                   Global.Activation.AppStartup.StatusText = Nothing
                   Try
                       Using d As New Dialogs()
                           d.Files.Enqueue(validator)
                           d.Files.Enqueue(cpj)
                           WithMain(Sub(f)
                                        MainWindow.Click(f.btnReValidate)
                                        Assert.Equal(cpj, TestWorkbook.Cell(f, "TDS", 15, 5))
                                    End Sub, wb)
                           Assert.Empty(d.Files)
                       End Using
                   Finally
                       Global.Activation.AppStartup.StatusText = oldStatus
                   End Try
               End Sub)
        Assert.Contains(T(90619), AppLog.Since(mark))
    End Sub

    ' ADP on a machine without the settings file at the system root that names the data folder
    ' (read by GetLicenseFilePath): the mapping workbook is not found and the user is told so.
    <Fact>
    Public Sub ADP_WithoutMapping_SaysSo()
        Ui.Run(Sub()
                   Using d As New Dialogs()
                       WithMain(Sub(f)
                                    MainWindow.Click(f.ADPToolStripMenuItem)
                                End Sub)
                       Assert.True(d.Saw("TDS mapping not found. Please download new version"), String.Join("; ", d.Seen))
                   End Using
               End Sub)
    End Sub

End Class
