' Shared support for the tests: token names, a workbook with the sheets the program looks up,
' text return files as the importers read them, one UI thread, a modal-dialog answerer, the main
' window opened the way the program opens it, the program's log, and the real program started as
' a child process on the same X display.
Imports System.Collections.Concurrent
Imports System.Runtime.InteropServices
Imports System.Threading
Imports ClosedXML.Excel

' Forms and the X display are shared: tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Hidden strings read as tokens ("S" &amp; n); the form types the code compares with them.</summary>
Public Module Tok
    Public Function T(n As Integer) As String
        Return Activation.StringDecoder.ReadString(n)
    End Function
    ''' <summary>RunStartupSequence: ImportExcelFile3 (record codes S209/S234/S927/S961).</summary>
    Public ReadOnly Property TypeExcel3 As String = T(18055)
    ''' <summary>RunStartupSequence: ImportExcelFile (record codes CD/DT/B/DD); opens on sheet S32446.</summary>
    Public ReadOnly Property TypeExcel As String = T(29148)
    Public Const Deductor As String = "TEST DEDUCTOR"
    Public Const Tan As String = "ABCD12345E"
End Module

''' <summary>A fresh folder for one test's files.</summary>
Public Module TestFiles
    Public Function NewDir() As String
        Dim d = Path.Combine(Path.GetTempPath(), "exceltestvb-" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Directory.CreateDirectory(d)
        Return d
    End Function
End Module

''' <summary>
''' The workbook a user starts from, in its plainest working form: every sheet the start, import
''' and layout code looks up (Excel_Load, ImportExcelFile3, ImportExcelFile, ImportDataFile,
''' FillDeducteeCombo, ApplySheetProtectionMode, FillReportSheet) for every form type, with
''' the deductor's details and a few challan and deductee rows. More than five sheets, because
''' FillDeducteeCombo reads Worksheets(4).
''' </summary>
Public Module TestWorkbook
    ''' <summary>Deductor sheets: B1 TAN, B3 name, B30/B31 year, B32 quarter (Cells(0/2/29/30/31, 1)).</summary>
    Public ReadOnly Property DataSheets As String() = {"deductorandfinyear", T(32446)}
    ''' <summary>Challan (report) sheet: data from row index 3 (ImportExcelFile3/ImportExcelFile write there).</summary>
    Public ReadOnly Property ChallanSheet As String = T(29510)
    ''' <summary>Deductee (summary) sheets, data from row index 2: S29541 (ImportExcelFile3/ImportDataFile),
    ''' S30733 (ImportExcelFile, Excel_Load default branch), DedRecSumm, ChallanDetails (FillDeducteeCombo).</summary>
    Public ReadOnly Property DeducteeSheets As String() = {T(29541), T(30733), "DedRecSumm", "ChallanDetails"}
    ''' <summary>Archive sheets ImportExcelFile3 shows or hides by year, the sheet S31610, and SALES_REGISTER, which
    ''' every key press in the sheet protects again (OnKeyDownProtectSheet).</summary>
    Public ReadOnly Property OtherSheets As String() = {T(29630), T(29663), T(29700), T(31610), "SALES_REGISTER"}

    Public Function Create(path As String, Optional challans As Integer = 2, Optional deductees As Integer = 3) As String
        Using wb As New XLWorkbook()
            For Each name In DataSheets
                Dim ws = wb.AddWorksheet(name)
                ws.Cell(1, 1).Value = "TAN" : ws.Cell(1, 2).SetValue(Tan)
                ws.Cell(3, 1).Value = "Deductor" : ws.Cell(3, 2).SetValue(Deductor)
                ws.Cell(30, 1).Value = "Year" : ws.Cell(30, 2).SetValue("2019-20")
                ws.Cell(31, 1).Value = "Year" : ws.Cell(31, 2).SetValue("2019-20")
                ws.Cell(32, 1).Value = "Quarter" : ws.Cell(32, 2).SetValue("Q4")
            Next
            Dim cs = wb.AddWorksheet(ChallanSheet)
            cs.Cell(1, 1).Value = "Challans"
            For Each h In {"No", "TDS", "Surcharge", "Cess", "Interest", "Fee", "Year", "Total", "Cheque", "BSR", "Date"}
                cs.Row(3).Cell(cs.Row(3).CellsUsed().Count() + 1).SetValue(h)
            Next
            For i = 1 To challans
                cs.Cell(3 + i, 1).SetValue(CStr(i)) : cs.Cell(3 + i, 2).SetValue(1000.0 * i)
                cs.Cell(3 + i, 9).SetValue(1000.0 * i) : cs.Cell(3 + i, 11).SetValue("0510308")
            Next
            For Each name In DeducteeSheets
                Dim ds = wb.AddWorksheet(name)
                ds.Cell(1, 1).Value = "Deductees"
                For Each h In {"No", "Challan", "PAN", "Name", "Code"}
                    ds.Row(2).Cell(ds.Row(2).CellsUsed().Count() + 1).SetValue(h)
                Next
                For i = 1 To deductees
                    Dim r = ds.Row(2 + i), ch = CStr((i - 1) Mod Math.Max(challans, 1) + 1)
                    r.Cell(1).SetValue(CStr(i)) : r.Cell(2).SetValue(ch) : r.Cell(3).SetValue("ABCPE000" & i & "F")
                    r.Cell(4).SetValue("DEDUCTEE " & i) : r.Cell(5).SetValue("DEDUCTEE " & i)
                    r.Cell(12).SetValue(ch) : r.Cell(19).SetValue(ch) : r.Cell(20).SetValue(ch)
                Next
            Next
            For Each name In OtherSheets
                wb.AddWorksheet(name).Cell(1, 1).Value = name
            Next
            wb.SaveAs(path)
        End Using
        Return path
    End Function

    ''' <summary>The workbook the form holds, saved and reopened with ClosedXML (formats, protection, visibility).</summary>
    Public Function Saved(f As Global.ExcelTestVB.Frm_ExcelUtility) As XLWorkbook
        Dim p = Path.Combine(TestFiles.NewDir(), "saved.xlsm")
        f.SpreadsheetControl1.Document.SaveDocument(p, DevExpress.Spreadsheet.DocumentFormat.Xlsm)
        Return New XLWorkbook(p)
    End Function

    ''' <summary>A cell's text as the form's spreadsheet shows it (zero-based row and column).</summary>
    Public Function Cell(f As Global.ExcelTestVB.Frm_ExcelUtility, sheet As String, row As Integer, col As Integer) As String
        Return f.SpreadsheetControl1.Document.Worksheets(sheet).Cells(row, col).DisplayText
    End Function
End Module

''' <summary>
''' A text return file in the layout the importers split: one record a line, field 0 the line
''' number, field 1 the record type, each field followed by TextHelper's separator (the last one
''' too), as CreateBatchHeader writes its lines.
''' </summary>
Public Class ReturnFile
    Private ReadOnly _lines As New List(Of String)
    Private ReadOnly _codes As String()
    Private ReadOnly _type As String
    Public Const ChallanValue As String = "ABCDE1234512345"

    ''' <summary>Record codes the importer for formType reads: file header, batch, challan, deductee.</summary>
    Public Shared Function Codes(formType As String) As String()
        If formType = TypeExcel Then Return {"CD", "DT", "B", "DD"}
        Return {T(209), T(234), T(927), T(961)}
    End Function

    Public Sub New(formType As String)
        _type = formType
        _codes = Codes(formType)
    End Sub

    ''' <summary>Adds a record of fieldCount fields; values holds index, text pairs.</summary>
    Public Function Add(recordType As String, fieldCount As Integer, ParamArray values() As Object) As ReturnFile
        Dim f = Enumerable.Repeat("", fieldCount).ToArray()
        f(0) = CStr(_lines.Count + 1) : f(1) = recordType
        For i = 0 To values.Length - 2 Step 2
            f(CInt(values(i))) = CStr(values(i + 1))
        Next
        _lines.Add(String.Join(Activation.TextHelper.GetSeparator(), f) & Activation.TextHelper.GetSeparator())
        Return Me
    End Function

    Public Function Header() As ReturnFile
        Return Add(_codes(0), 18, 2, Tan, 4, "05042019", 6, "1", 9, "R")
    End Function

    ''' <summary>Batch record: field 4 the form type, field 7 or 8 must be 15 characters, field 16 the period.</summary>
    Public Function Batch(Optional formType As String = Nothing, Optional challanValue As String = ChallanValue) As ReturnFile
        Return Add(_codes(1), 62, 4, If(formType, _type), 7, challanValue, 12, Tan, 14, Deductor, 16, "20192020")
    End Function

    ''' <summary>Challan record: field 3 its number, 11 cheque no, 15 BSR code, 17 date (ddMMyyyy),
    ''' 21 tax, 22 surcharge (read as a digit by Newconsolfile), 26 total deposited.</summary>
    Public Function Challan(no As Integer, amount As Double) As ReturnFile
        Return Add(_codes(2), 42, 3, no, 4, "1", 11, CStr(700 + no), 15, "0510308", 17, "05042019",
                   21, amount, 22, "0", 23, "0", 24, "0", 25, "0", 26, amount)
    End Function

    ''' <summary>Deductee record under the last challan: field 4 its serial, 9 PAN, 12 name, 13 tax,
    ''' 18 tax deposited, 21 amount paid, 22/23 dates (ddMMyyyy).</summary>
    Public Function Deductee(serial As Integer, name As String, tax As Double, Optional paidOn As String = "05042019") As ReturnFile
        Return Add(_codes(3), 36, 3, serial, 4, serial, 9, "ABCPE100" & serial & "F", 12, name, 13, tax, 14, "0", 15, "0",
                   18, tax, 21, tax * 10, 22, paidOn, 23, paidOn)
    End Function

    ''' <summary>Header, batch, then each challan with its deductees ("DEDUCTEE c-k").</summary>
    Public Shared Function Sample(formType As String, challans As Integer, deducteesEach As Integer) As ReturnFile
        Dim r = New ReturnFile(formType).Header().Batch()
        For c = 1 To challans
            r.Challan(c, 5000 * c)
            For k = 1 To deducteesEach
                r.Deductee(k, "DEDUCTEE " & c & "-" & k, 100 * k)
            Next
        Next
        Return r
    End Function

    Public Function Save(path As String) As String
        File.WriteAllLines(path, _lines)
        Return path
    End Function
End Class

''' <summary>
''' One thread for every form of every test (WinForms wants its forms on one thread). Run posts a
''' piece of test code to it and waits; its exceptions (assertions too) come back to the caller.
''' </summary>
Public Module Ui
    Private ReadOnly Gate As New Object
    Private _work As BlockingCollection(Of Action)

    Public Sub Run(action As Action, Optional timeoutSeconds As Integer = 240)
        Dim work As BlockingCollection(Of Action)
        SyncLock Gate
            If _work Is Nothing Then
                Dim q As New BlockingCollection(Of Action)()
                Dim th As New Thread(Sub()
                                         For Each a In q.GetConsumingEnumerable()
                                             a()
                                         Next
                                     End Sub) With {.IsBackground = True, .Name = "UI"}
                th.SetApartmentState(ApartmentState.STA)
                th.Start()
                _work = q
            End If
            work = _work
        End SyncLock
        Dim err As Exception = Nothing
        Dim done As New ManualResetEventSlim()
        work.Add(Sub()
                     Try
                         action()
                     Catch ex As Exception
                         err = ex
                     Finally
                         done.Set()
                     End Try
                 End Sub)
        If Not done.Wait(TimeSpan.FromSeconds(timeoutSeconds)) Then
            ' The thread is stuck (an unanswered dialog?): later tests get a fresh UI thread.
            SyncLock Gate
                If _work Is work Then _work = Nothing
            End SyncLock
            Throw New TimeoutException("UI work did not finish")
        End If
        If err IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(err).Throw()
    End Sub

    ''' <summary>Pumps messages (timers, dialogs) on the calling UI thread until cond holds.</summary>
    Public Sub PumpUntil(cond As Func(Of Boolean), Optional timeoutMs As Integer = 120000)
        Dim sw = Stopwatch.StartNew()
        Do Until cond()
            If sw.ElapsedMilliseconds > timeoutMs Then Throw New TimeoutException("condition not reached")
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
    End Sub

    Public Sub Pump(ms As Integer)
        Dim sw = Stopwatch.StartNew()
        PumpUntil(Function() sw.ElapsedMilliseconds >= ms)
    End Sub
End Module

''' <summary>
''' Answers every modal form on the UI thread (MsgBox and MessageBox are forms under Mono too): records
''' "caption: text" in Seen, types FileName into a file dialog (a new file dialog first takes the next
''' of Files as FileName), types the next of Inputs into a new input box, and presses the first of
''' Buttons it finds, else closes the form. A modal window of type Own (the program's window under
''' test) is not answered: while it is on top it gets the queued Steps, one a tick. Create it on the
''' UI thread before the step that opens dialogs; forms of other threads (a stuck earlier test's) are
''' left alone.
''' </summary>
Public NotInheritable Class Dialogs
    Implements IDisposable
    Public ReadOnly Seen As New List(Of String)
    Public Property FileName As String
    Public ReadOnly Files As New Queue(Of String)
    Public ReadOnly Inputs As New Queue(Of String)
    Public Property Buttons As String() = {"OK", "Yes", "Open"}
    Public Property Own As Type
    Public ReadOnly Steps As New Queue(Of Action(Of Form))
    Private _stepping As Boolean
    Private ReadOnly _known As New HashSet(Of Form)
    Private WithEvents _timer As New System.Windows.Forms.Timer With {.Interval = 100}

    Public Sub New(Optional fileName As String = Nothing)
        Me.FileName = fileName
        _timer.Start()
    End Sub

    Public Function Saw(part As String) As Boolean
        Return Seen.Any(Function(s) s.Contains(part))
    End Function

    Private Sub Answer(sender As Object, e As EventArgs) Handles _timer.Tick
        Dim open = Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal AndAlso x.Visible AndAlso Not x.InvokeRequired).ToList()
        For Each f In open
            If f.IsDisposed OrElse Not f.Visible Then Continue For
            If Own IsNot Nothing AndAlso Own.IsInstanceOfType(f) Then
                If f Is open.Last() Then TakeStep(f)
                Continue For
            End If
            Dim isNew = _known.Add(f)
            If isNew Then
                Seen.Add(Describe(f))
                AddHandler f.VisibleChanged, AddressOf Forget
            End If
            Dim all = Controls(f)
            Dim isFileDialog = f.GetType().FullName.Contains("CommonDialog")
            If isNew AndAlso isFileDialog AndAlso Files.Count > 0 Then FileName = Files.Dequeue()
            If FileName IsNot Nothing AndAlso isFileDialog Then
                Dim box = all.OfType(Of ComboBox)().FirstOrDefault(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                If box IsNot Nothing Then box.Text = FileName
            End If
            Dim input = all.OfType(Of TextBox)().FirstOrDefault()
            If isNew AndAlso Not isFileDialog AndAlso input IsNot Nothing AndAlso Inputs.Count > 0 Then input.Text = Inputs.Dequeue()
            Dim b = Buttons.Select(Function(name) all.OfType(Of Button)().FirstOrDefault(Function(x) x.Visible AndAlso x.Text.Replace("&", "") = name)).FirstOrDefault(Function(x) x IsNot Nothing)
            If b IsNot Nothing Then b.PerformClick() Else f.Close()
        Next
    End Sub

    ''' <summary>A form shown again (a file dialog's form is reused) counts as new.</summary>
    Private Sub Forget(sender As Object, e As EventArgs)
        Dim f = CType(sender, Form)
        If f.Visible Then Return
        RemoveHandler f.VisibleChanged, AddressOf Forget
        _known.Remove(f)
    End Sub

    ''' <summary>Runs the next of Steps on the own window outside the tick: Mono fires no timer again while its Tick runs.</summary>
    Private Sub TakeStep(f As Form)
        If _stepping OrElse Steps.Count = 0 Then Return
        _stepping = True
        Dim s = Steps.Dequeue()
        f.BeginInvoke(Sub()
                          Try
                              s(f)
                          Finally
                              _stepping = False
                          End Try
                      End Sub)
    End Sub

    Private Shared Function Describe(f As Form) As String
        Dim fi = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        Dim text = If(fi IsNot Nothing, CStr(fi.GetValue(f)), String.Join(" | ", Controls(f).OfType(Of Label)().Select(Function(l) l.Text)))
        Return f.Text & ": " & text
    End Function

    Private Shared Function Controls(c As Control) As List(Of Control)
        Dim l As New List(Of Control)
        For Each x As Control In c.Controls
            l.Add(x) : l.AddRange(Controls(x))
        Next
        Return l
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Stop() : _timer.Dispose()
    End Sub
End Class

''' <summary>The main window opened as AppStartup.Main does (SendOption, then shown), with its Timer1 run.</summary>
Public Module MainWindow
    Public Function Open(workbook As String, textFile As String, formType As String) As Global.ExcelTestVB.Frm_ExcelUtility
        Dim f As New Global.ExcelTestVB.Frm_ExcelUtility()
        f.SendOption(workbook, textFile, formType)
        ' OnFormLoad starts Timer1; its first tick turns it off, loads the workbook,
        ' imports when a text file is given, and lays out the sheets.
        f.Show()
        Ui.PumpUntil(Function() Not f.Timer1.Enabled)
        Ui.Pump(200)
        Return f
    End Function

    ''' <summary>On the UI thread: opens the window, runs body with it and the dialog answerer (a plain
    ''' Dialogs unless answerer makes another), then closes the window.</summary>
    Public Sub Use(workbook As String, textFile As String, formType As String, body As Action(Of Global.ExcelTestVB.Frm_ExcelUtility, Dialogs), Optional answerer As Func(Of Dialogs) = Nothing)
        Ui.Run(Sub()
                   Using d = If(answerer, Function() New Dialogs())()
                       Dim f = Open(workbook, textFile, formType)
                       Try
                           body(f, d)
                       Finally
                           Close(f)
                       End Try
                   End Using
               End Sub)
    End Sub

    ''' <summary>PerformClick on a button or menu item, then lets its timers and dialogs run.</summary>
    Public Sub Click(item As Object)
        item.PerformClick()
        Ui.Pump(200)
    End Sub

    Public Sub Close(f As Form)
        If f IsNot Nothing AndAlso Not f.IsDisposed Then f.Close() : f.Dispose()
        Activation.AppStartup.CloseWaitMessage()
        Ui.Pump(100)
    End Sub
End Module

''' <summary>AppStartup.WriteLog's file: My.Application.Info.DirectoryPath (the entry program's folder) and a token.</summary>
Public Module AppLog
    Public ReadOnly Property FilePath As String
        Get
            Dim dirs = {Reflection.Assembly.GetEntryAssembly()?.Location, GetType(Global.ExcelTestVB.Frm_ExcelUtility).Assembly.Location}
            Return dirs.Where(Function(d) d IsNot Nothing).Select(Function(d) Path.GetDirectoryName(d) & T(97678)).
                OrderByDescending(Function(p) File.Exists(p)).First()
        End Get
    End Property

    Public Function Mark() As Long
        Return If(File.Exists(FilePath), New FileInfo(FilePath).Length, 0)
    End Function

    Public Function Since(mark As Long) As String
        If Not File.Exists(FilePath) Then Return ""
        Dim all = File.ReadAllBytes(FilePath)
        Return Text.Encoding.UTF8.GetString(all, CInt(Math.Min(mark, all.Length)), CInt(all.Length - Math.Min(mark, all.Length)))
    End Function
End Module

''' <summary>The built program started as a user starts it, on this test run's X display.</summary>
Public Module ChildProgram
    Public ReadOnly Property BinDir As String = Path.GetDirectoryName(GetType(Global.ExcelTestVB.Frm_ExcelUtility).Assembly.Location)

    Public Function Start(ParamArray args() As String) As Process
        Dim exe = Path.Combine(BinDir, "ExcelTestVB.exe")
        Dim psi As New ProcessStartInfo("mono", String.Join(" ", {exe}.Concat(args).Select(Function(a) """" & a & """"))) With {
            .UseShellExecute = False, .WorkingDirectory = BinDir}
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Return Process.Start(psi)
    End Function

    Private Function Run(cmd As String, args As String) As String
        Using p = Process.Start(New ProcessStartInfo(cmd, args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
            Dim o = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return o
        End Using
    End Function

    ''' <summary>Shown top-level windows: id and name (xwininfo).</summary>
    Public Function Windows() As Dictionary(Of String, String)
        Dim r As New Dictionary(Of String, String)
        For Each m As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(Run("xwininfo", "-root -children"), "^\s*(0x[0-9a-f]+) ""(.*)"":", Text.RegularExpressions.RegexOptions.Multiline)
            If Run("xwininfo", "-id " & m.Groups(1).Value).Contains("IsViewable") Then r(m.Groups(1).Value) = m.Groups(2).Value
        Next
        Return r
    End Function

    ''' <summary>Waits for a shown window whose name fits and that is not in before; its id, or Nothing.</summary>
    Public Function WaitWindow(fits As Func(Of String, Boolean), Optional before As ICollection(Of String) = Nothing, Optional timeoutMs As Integer = 60000) As String
        Dim sw = Stopwatch.StartNew()
        Do While sw.ElapsedMilliseconds < timeoutMs
            Dim hit = Windows().FirstOrDefault(Function(w) fits(w.Value) AndAlso (before Is Nothing OrElse Not before.Contains(w.Key)))
            If hit.Key IsNot Nothing Then Return hit.Key
            Thread.Sleep(300)
        Loop
        Return Nothing
    End Function

    <StructLayout(LayoutKind.Explicit, Size:=192)>
    Private Structure XClientMessageEvent
        <FieldOffset(0)> Public Type As Integer
        <FieldOffset(24)> Public Display As IntPtr
        <FieldOffset(32)> Public Window As IntPtr
        <FieldOffset(40)> Public MessageType As IntPtr
        <FieldOffset(48)> Public Format As Integer
        <FieldOffset(56)> Public Data0 As IntPtr
        ' A button event's fields (ButtonPress 4, ButtonRelease 5).
        <FieldOffset(64)> Public X As Integer
        <FieldOffset(68)> Public Y As Integer
        <FieldOffset(84)> Public Button As Integer
        <FieldOffset(88)> Public SameScreen As Integer
    End Structure
    Private Declare Function XOpenDisplay Lib "libX11.so.6" (d As IntPtr) As IntPtr
    Private Declare Ansi Function XInternAtom Lib "libX11.so.6" (d As IntPtr, name As String, onlyIfExists As Boolean) As IntPtr
    Private Declare Function XSendEvent Lib "libX11.so.6" (d As IntPtr, w As IntPtr, propagate As Boolean, mask As IntPtr, ByRef ev As XClientMessageEvent) As Integer
    Private Declare Function XCloseDisplay Lib "libX11.so.6" (d As IntPtr) As Integer

    ''' <summary>Closes a window as its title bar's close box does (WM_DELETE_WINDOW).</summary>
    Public Sub CloseWindow(id As String)
        Dim d = XOpenDisplay(IntPtr.Zero)
        Dim ev As New XClientMessageEvent With {.Type = 33, .Display = d, .Window = New IntPtr(Convert.ToInt64(id, 16)),
            .MessageType = XInternAtom(d, "WM_PROTOCOLS", False), .Format = 32, .Data0 = XInternAtom(d, "WM_DELETE_WINDOW", False)}
        XSendEvent(d, ev.Window, False, IntPtr.Zero, ev)
        XCloseDisplay(d)
    End Sub

    ''' <summary>Clicks a control of a shown window by its text, as the mouse's left button does (press and release on
    ''' the control's client window, the child X window under the one Mono names with the text).</summary>
    Public Sub Click(id As String, label As String)
        Dim d = XOpenDisplay(IntPtr.Zero), m = Text.RegularExpressions.Regex.Match(Run("xwininfo", "-tree -id " & id), """" & label & """: \(\)\s+(\d+)x(\d+)\S+\s+\S+\s+1 child:\s+(0x[0-9a-f]+)")
        Dim ev As New XClientMessageEvent With {.Display = d, .Window = New IntPtr(Convert.ToInt64(m.Groups(3).Value, 16)),
            .X = CInt(m.Groups(1).Value) \ 2, .Y = CInt(m.Groups(2).Value) \ 2, .Button = 1, .SameScreen = 1}
        For Each type In {4, 5}
            ev.Type = type
            XSendEvent(d, ev.Window, False, IntPtr.Zero, ev)
        Next
        XCloseDisplay(d)
    End Sub
End Module
