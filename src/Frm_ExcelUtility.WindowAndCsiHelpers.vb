' Helpers for the form that find a process window by title, read a delay setting from a text file
' beside the executable, decide from the shared report sheet whether a download is needed, and
' bind the shared data sheet. Shared state lives on AppStartup. IsneeddownloadCSI needs
' ReportSheet to be set before it is called, and LoadSheetData sets DataSheet from the spreadsheet
' control's document before reading cells from it.
Imports System.IO
Imports Activation
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports DevExpress.XtraSpreadsheet

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The loop never stops at a match, so the last process whose title contains wName wins;
    ''' IntPtr.Zero is returned when nothing matches.
    ''' </summary>
    Public Function GetWindowHandleByTitle(wName As String) As IntPtr
        Dim ParentHandle As IntPtr = IntPtr.Zero
        Try
            Dim Allproc() As Process = Process.GetProcesses()
            For Each proc As Process In Allproc
                ' Each process has its own Try so that one unreadable process doesn't end the
                ' scan.
                Try
                If proc.MainWindowTitle.Contains(wName) Then
                    ParentHandle = proc.MainWindowHandle
                End If
                AppStartup.WriteLog("Browser title found " & proc.MainWindowTitle.ToString, "GetWindowHandleByTtitle", "All gathered winows")
                Catch exProc As Exception

                End Try
            Next
        Catch ex As Exception

        End Try
        Return ParentHandle
    End Function

    Public Function GetDelayTimeFromFile() As Long
        Try
            ' Defaults to 1 when the file is missing, and also when its text can't convert to
            ' Long, because the Catch returns 1.
            Dim DelayTimeFile As String = System.Windows.Forms.Application.StartupPath & "\DellayTime.txt"
            Dim DelayTMe As Long = 1
            If File.Exists(DelayTimeFile) Then
                DelayTMe = File.ReadAllText(DelayTimeFile)
            End If
            Return DelayTMe
        Catch ex As Exception
            AppStartup.WriteLog(ex, Me.Name, StringDecoder.ReadString(64723))
            Return 1
        End Try
    End Function

    Public Function IsneeddownloadCSI() As Boolean

        ' The scan runs 100 rows past the used range, so a bottom row index of 50 scans up to 150
        ' unless an empty first-column cell stops it sooner.
        Dim FK_Last_Row As Integer = AppStartup.ReportSheet.GetDataRange().BottomRowIndex + 100

        AppStartup.WriteLog(StringDecoder.ReadString(64764), StringDecoder.ReadString(61095) & AppStartup.DownloadUrl, StringDecoder.ReadString(64843))
        ' The status column is index 11 for "Karnataka" and 12 otherwise; a trimmed,
        ' case-insensitive "PENDING" returns True.
        If AppStartup.DownloadUrl = "Karnataka" Then
            For i As Integer = 2 To FK_Last_Row
                If AppStartup.ReportSheet.Cells(i, 0).DisplayText = "" Then
                    Return False
                End If
                If Trim(AppStartup.ReportSheet.Cells(i, 11).DisplayText.ToString.ToUpper) = "PENDING" Then
                    Return True
                End If
                IsneeddownloadCSI = False
            Next
        Else
            For i As Integer = 2 To FK_Last_Row
                If AppStartup.ReportSheet.Cells(i, 0).DisplayText = "" Then
                    Return False
                End If
                If Trim(AppStartup.ReportSheet.Cells(i, 12).DisplayText.ToString.ToUpper) = "PENDING" Then
                    Return True
                End If
                IsneeddownloadCSI = False
            Next
        End If

        ' This line is reached only when no empty cell or PENDING row appeared within the bound,
        ' and the function then returns its default False.
        AppStartup.WriteLog("Returned False", StringDecoder.ReadString(61095) & AppStartup.DownloadUrl, StringDecoder.ReadString(64843))

    End Function

    Private Sub LoadSheetData()
        Dim wb As IWorkbook
        wb = SpreadsheetControl1.Document

        If AppStartup.DownloadUrl = "Kerala" Then
            AppStartup.DataSheet = wb.Worksheets(StringDecoder.ReadString(32446))
        Else
            AppStartup.DataSheet = wb.Worksheets(StringDecoder.ReadString(31610))
        End If


        ' These fixed cells are read from whichever sheet was selected above.
        RowCounter.DeductorName = AppStartup.DataSheet.Cells(15, 1).DisplayText
        _exportFilePath = UCase(AppStartup.DataSheet.Cells(31, 1).Value.ToString)
    End Sub

End Class
