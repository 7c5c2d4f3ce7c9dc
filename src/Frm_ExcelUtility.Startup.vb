' When the import button is clicked, this code picks one import routine by comparing
' AppStartup.DownloadUrl with stored strings. It then loads Excel, sets _isExcelLoaded, closes the
' wait notice and shows an information box, logging through AppStartup.WriteLog around each step.
' Any exception from these steps is handled by one Catch block. LoadStateNames separately fills
' the shared _stateNames array with fixed texts read through StringDecoder.ReadString.
Imports System.Data.OleDb
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports MySql.Data.MySqlClient
Imports WatiN
Imports WatiN.Core
Imports WatiN.Core.Native.Windows
Imports WatiN.Core.DialogHandlers
Imports System.Runtime.InteropServices 'SendMessageA
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The handler only calls RunStartupSequence, so the same sequence can be run without a click
    ''' event.
    ''' </summary>
    Private Sub HandleStartup(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnImport.Click
        RunStartupSequence()
    End Sub

    ''' <summary>
    ''' The DownloadUrl tests run in order and only the first match imports. If none matches, no
    ''' import runs, but Excel_Load and the later steps still run.
    ''' </summary>
    Private Sub RunStartupSequence()
        Try
            If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
                ' The entries before and after ImportExcelFile3 share their last argument, which
                ' ties the pair together in the log.
                AppStartup.WriteLog(StringDecoder.ReadString(29075), Me.Name, StringDecoder.ReadString(29104))
                ImportExcelFile3()
                AppStartup.WriteLog(StringDecoder.ReadString(29123), Me.Name, StringDecoder.ReadString(29104))
            ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
                ' Unlike the other branches, this one writes no log entries around its import.
                ImportExcelFile()
            ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Or AppStartup.DownloadUrl = StringDecoder.ReadString(29164) Then
                ' The same text is logged before and after ImportDataFile, so the two entries show
                ' _officeVersionCode before and after the import.
                AppStartup.WriteLog(StringDecoder.ReadString(29171) & _officeVersionCode, Me.Name, StringDecoder.ReadString(29230))
                ' Either of the two DownloadUrl values leads here. VB's Or evaluates both
                ' comparisons, not just the first.
                ImportDataFile()
                AppStartup.WriteLog(StringDecoder.ReadString(29171) & _officeVersionCode, Me.Name, StringDecoder.ReadString(29230))
            End If

            AppStartup.WriteLog(StringDecoder.ReadString(29075), StringDecoder.ReadString(29251), StringDecoder.ReadString(29272))
            Excel_Load()
            ' The flag is set only after Excel_Load returns normally. If it throws, the flag keeps
            ' its earlier value.
            _isExcelLoaded = True
            AppStartup.WriteLog(StringDecoder.ReadString(29301), StringDecoder.ReadString(29251), StringDecoder.ReadString(29272))

            ' If an exception occurs before this point, the Catch block closes the wait notice.
            AppStartup.CloseWaitMessage()

            AppStartup.WriteLog(StringDecoder.ReadString(29075), StringDecoder.ReadString(29326), StringDecoder.ReadString(29272))

            ' MessageBox.Show blocks until the user closes the box, so the following log entry
            ' marks its dismissal.
            MessageBox.Show(StringDecoder.ReadString(29357), StringDecoder.ReadString(29410), _
                 MessageBoxButtons.OK, MessageBoxIcon.Information, _
                 MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)

            AppStartup.WriteLog(StringDecoder.ReadString(29301), StringDecoder.ReadString(29429), StringDecoder.ReadString(29272))

        Catch ex As Exception
            ' The message is logged and shown, and the exception is not rethrown, so the caller sees a
            ' normal return.
            AppStartup.WriteLog(ex.Message, Me.Name, StringDecoder.ReadString(29272))
            ' An exception thrown after the earlier CloseWaitMessage call also reaches this line,
            ' so CloseWaitMessage can run twice in one pass.
            AppStartup.CloseWaitMessage()
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' _stateNames must already be sized to index 99 or more before this runs. Index 0 and indexes 36 to
    ''' 98 are never set and stay Nothing.
    ''' </summary>
    Private Sub LoadStateNames()
        ' Entries are written one by one by fixed index. If the array is smaller than the summary
        ' requires, the first index past its end throws IndexOutOfRangeException.
        _stateNames(1) = StringDecoder.ReadString(1424)
        _stateNames(2) = StringDecoder.ReadString(1479)
        _stateNames(3) = StringDecoder.ReadString(1508)
        _stateNames(4) = StringDecoder.ReadString(1543)
        _stateNames(5) = StringDecoder.ReadString(1554)
        _stateNames(6) = StringDecoder.ReadString(1565)
        _stateNames(7) = StringDecoder.ReadString(1586)
        _stateNames(8) = StringDecoder.ReadString(1627)
        _stateNames(9) = StringDecoder.ReadString(1650)
        _stateNames(10) = StringDecoder.ReadString(1661)
        _stateNames(11) = StringDecoder.ReadString(1668)
        _stateNames(12) = StringDecoder.ReadString(1683)
        _stateNames(13) = StringDecoder.ReadString(1698)
        _stateNames(14) = StringDecoder.ReadString(1731)
        _stateNames(15) = StringDecoder.ReadString(1762)
        _stateNames(16) = StringDecoder.ReadString(1781)
        _stateNames(17) = StringDecoder.ReadString(1794)
        _stateNames(18) = StringDecoder.ReadString(1817)
        _stateNames(19) = StringDecoder.ReadString(1846)
        _stateNames(20) = StringDecoder.ReadString(1869)
        _stateNames(21) = StringDecoder.ReadString(1882)
        _stateNames(22) = StringDecoder.ReadString(1901)
        _stateNames(23) = StringDecoder.ReadString(1916)
        _stateNames(24) = StringDecoder.ReadString(1933)
        _stateNames(25) = StringDecoder.ReadString(1946)
        _stateNames(26) = StringDecoder.ReadString(1969)
        _stateNames(27) = StringDecoder.ReadString(1982)
        _stateNames(28) = StringDecoder.ReadString(2001)
        _stateNames(29) = StringDecoder.ReadString(2014)
        _stateNames(30) = StringDecoder.ReadString(2033)
        _stateNames(31) = StringDecoder.ReadString(2048)
        _stateNames(32) = StringDecoder.ReadString(2075)
        _stateNames(33) = StringDecoder.ReadString(2098)
        _stateNames(34) = StringDecoder.ReadString(2123)
        _stateNames(35) = StringDecoder.ReadString(2146)
        ' Index 99 stands apart from the filled range 1 to 35, so a pass that skips Nothing
        ' entries finds 36 names.
        _stateNames(99) = StringDecoder.ReadString(2165)
    End Sub

End Class
