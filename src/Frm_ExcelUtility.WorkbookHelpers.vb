' Works with the workbook at the active file path through Excel COM interop, and with the
' spreadsheet control on this form. One path reopens the workbook, shows one sheet and re-protects
' it, then saves and closes the file, reporting success as a Boolean. Header records have their
' numeric state codes replaced with upper-cased names from _stateNames, which LoadStateNames must
' fill first. Report filling runs inside a single spreadsheet update batch, with a log entry
' written before and after it.
Imports Microsoft.Office.Interop

Partial Public Class Frm_ExcelUtility
    Inherits Form

    Private Function SaveAndCloseWorkbook() As Boolean
        Try
            SaveAndCloseWorkbook = False
            Dim strWorkBookName As String = Activation.AppStartup.ActiveFilePath
            Dim strSheetName As String = Activation.StringDecoder.ReadString(31610)
            Dim xlWb As Excel.Workbook = Nothing
            Dim xlws As Excel.Worksheet: xlws = Nothing
            ' GetObject with a file path binds to that workbook, opening it if it is not already
            ' open.
            xlWb = GetObject(strWorkBookName)
            xlws = xlWb.Sheets(strSheetName)
            ' The same decoded string is passed to both Unprotect calls and to Protect, so the
            ' sheet is protected again before the save.
            xlWb.Unprotect(Activation.StringDecoder.ReadString(31643))
            xlws.Unprotect(Activation.StringDecoder.ReadString(31643))
            xlws.Activate()
            xlws.Visible = Excel.XlSheetVisibility.xlSheetVisible
            xlws.Protect(Activation.StringDecoder.ReadString(31643), , , , , , , , , , , , , , , )
            xlWb.Save()
            xlWb.Close()
            xlWb = Nothing
            SaveAndCloseWorkbook = True
        Catch ex As Exception
            ' Any interop or lookup failure, such as a sheet name missing from the workbook,
            ' returns False and skips the save.
            SaveAndCloseWorkbook = False
        End Try
    End Function

    Private Sub NormalizeRecordValues(ByVal gettdsdetails As Activation.RowCounter.HeaderRecord)
        ' The lookups below index _stateNames, so it must be loaded before they run.
        LoadStateNames()

        Dim dbl_itemCtr As Double
        dbl_itemCtr = 1
        Do
            ' The state code doubles as the index into _stateNames, so code 7 becomes the upper-cased
            ' _stateNames(7); codes outside 1 to 99 leave the field unchanged.
            If gettdsdetails.DetailStateNameAlt = dbl_itemCtr Then
                gettdsdetails.DetailStateNameAlt = UCase(_stateNames(dbl_itemCtr))
                Exit Do
            End If
            dbl_itemCtr = dbl_itemCtr + 1
        Loop Until dbl_itemCtr > 99

        ' DetailStateName gets the same code-to-name mapping, with the counter reset to 1.
        dbl_itemCtr = 1
        Do
            If gettdsdetails.DetailStateName = dbl_itemCtr Then
                gettdsdetails.DetailStateName = UCase(_stateNames(dbl_itemCtr))
                Exit Do
            End If
            dbl_itemCtr = dbl_itemCtr + 1
        Loop Until dbl_itemCtr > 99

    End Sub

#Region " New Consolidation file"

    Public Function Newconsolfile() As Boolean
        Dim stradhar As String
        stradhar = _consolCode
        Dim first As Long
        ' A first character that is not a digit returns False before the length is checked.
        If Not Long.TryParse(Strings.Left(stradhar, 1), first) Then
            Return False
        End If
        ' A 15-character code starting with "0" gives True; the same code starting with "2", or
        ' any 14-character code, gives False.
        If Len(stradhar) = 15 And first = 0 Then
            Newconsolfile = True
        Else
            Newconsolfile = False
        End If

    End Function

#End Region

    Public Sub FillExcelSheet()
        ' BeginUpdate pairs with EndUpdate at the end, so all writes made by FillReportSheet are
        ' shown in one redraw.
        SpreadsheetControl1.BeginUpdate()

        If Activation.AppStartup.DownloadUrl = Activation.StringDecoder.ReadString(18055) Then

        ElseIf Activation.AppStartup.DownloadUrl = Activation.StringDecoder.ReadString(29148) Then

        Else


        End If

        ' The two log calls bracket FillReportSheet and share their second and third arguments.
        Activation.AppStartup.WriteLog(Activation.StringDecoder.ReadString(32127), Activation.StringDecoder.ReadString(32156), Activation.StringDecoder.ReadString(32203))


        FillReportSheet()
        Activation.AppStartup.WriteLog(Activation.StringDecoder.ReadString(32228), Activation.StringDecoder.ReadString(32156), Activation.StringDecoder.ReadString(32203))


        If Activation.AppStartup.DownloadUrl = Activation.StringDecoder.ReadString(18055) And UCase(Trim(_reportSettings.B2BFlag)) = Activation.StringDecoder.ReadString(15050) Then


        End If


        SpreadsheetControl1.EndUpdate()
    End Sub

End Class
