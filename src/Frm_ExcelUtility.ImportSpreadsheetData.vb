' Imports a filled-in template workbook, chosen by the user, into the workbook held by
' SpreadsheetControl1, then saves that workbook and ends the application. The chosen file is
' opened twice. It is bound as a late-bound automation object in _sheetData, which some branches
' use for a sheet check. It is also loaded as a DevExpress document in SpreadsheetControl2, which
' supplies the rows that are copied. AppStartup.DownloadUrl picks one of four branches, each with
' its own sheets, columns and target layout. Each branch scans the source rows and tests amounts
' against ComputeRowDifference, requires ConfirmDocHasAllProp, finds the first free row of
' AppStartup.SummarySheet, then copies rows there and highlights them.
Imports Activation
Imports DevExpress.Spreadsheet
Imports Microsoft.VisualBasic.CompilerServices

Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Runs on btnImportTemplate.Click. Any exception below is caught at the end, which closes the
    ''' wait message and shows the exception text without saving. An Exit Sub after a failed check
    ''' also leaves the summary workbook unsaved. LicenseValidator.CharIndex and
    ''' LicenseValidator.RetryCount serve as loop counters throughout, so their values are left
    ''' changed after this method runs.
    ''' </summary>
    Private Sub ImportSpreadsheetData() Handles btnImportTemplate.Click
        Dim OFD As New OpenFileDialog
        Dim RefFile As String
        ' Running total of the amount column over all scanned rows. In the keyed branches it is
        ' later reused to hold the figure computed for one key at a time.
        Dim cntTotalETDSPayment As Double = 0
        ' Holds the key read from each row as a String, so the > 0 test and CInt convert it. Text
        ' that cannot be read as a number throws into the Catch block. After a scan loop it keeps
        ' the value from the last scanned row.
        Dim cntChallan As String = ""
        ' Row index of the first source row whose first column is empty, found by the scan loops
        ' starting at row 3. It stays 0 if no empty row turns up before 200000. It sets how many
        ' rows the copy loops visit.
        Dim ECRowCnt As Double
        Dim Tmprow As Double
        Dim AllowedAmount As Double
        ' Number of occupied summary rows counted from row 1; new rows are written from index sr +
        ' 1.
        Dim sr As Integer
        Dim FileExcel As Object
        Dim d As String
        Dim cmdChallan As String
        Dim r As DataRow
        Dim dt As DataTable
        Dim datav As DataView
        Dim Valid As Boolean
        Dim FailedPan As String
        Dim BankChallanCnt As DataRow
        Try
            OFD.Filter = "Excel Files (*.xls*)|*.xls*" 'Shows only xls and xlsx files
            OFD.FileName = "" 'set default File Name as blank
            ' The dialog result is not checked. RefFile takes whatever FileName the dialog leaves,
            ' which stays as set above when the user cancels.
            Dim result As DialogResult = OFD.ShowDialog()
            RefFile = OFD.FileName
            AppStartup.ShowWaitMessage(StringDecoder.ReadString(35809))
            _sheetData = Nothing
            ' GetObject with a file path binds to that file through the application registered for
            ' it and returns a late-bound workbook object. _sheetData keeps it until the late call
            ' near the end of each branch.
            _sheetData = GetObject(RefFile)
            ' Only the literal 26Q is compared directly; the other branches compare with strings
            ' from StringDecoder.ReadString. A value matching none of them goes straight to the
            ' save at the end.
            If AppStartup.DownloadUrl = "26Q" Then
                ' Reads, through CallByName, the property named by ReadString(35883) from the
                ' sheet at index 4 of the automation workbook. It must equal the same string that
                ' names the data sheet on the next lines, so any other workbook is rejected before
                ' anything is loaded.
                If CallByName(_sheetData.sheets(4), StringDecoder.ReadString(35883), CallType.Get) <> StringDecoder.ReadString(33773) Then
                    MsgBox("This is not 26Q Return Copy.", vbOKOnly, Nothing)
                    Exit Sub
                End If
                Dim LoadRef As Boolean
                ' Loads the same file again into SpreadsheetControl2 as an xlsm document. This
                ' copy, not the automation object, is the source of the rows copied below.
                LoadRef = SpreadsheetControl2.Document.LoadDocument(RefFile, DocumentFormat.Xlsm)
                FileExcel = _sheetData.sheets(StringDecoder.ReadString(33773))

                'Checking Challan Property
                For LicenseValidator.CharIndex = 3 To 200000
                    ' Scans the automation sheet from row 3 until the first column is empty. Cells
                    ' here follows the automation object's own one-based indexing, unlike the
                    ' zero-based DevExpress Cells used later. Example: data in rows 3, 4 and 5
                    ' with row 6 empty gives ECRowCnt = 6, three data rows.
                    If CStr(FileExcel.cells(LicenseValidator.CharIndex, 1).value) = "" Then
                        ECRowCnt = LicenseValidator.CharIndex
                        Exit For
                    End If
                    cntChallan = _sheetData.sheets(StringDecoder.ReadString(33773)).cells(LicenseValidator.CharIndex, 12).value
                    ' A key missing from _lookupMap only raises a message; the scan and the import
                    ' carry on.
                    If cntChallan > 0 Then
                        If Not _lookupMap.ContainsValue(CInt(cntChallan)) Then
                            MsgBox("Invoice For FY " & cntChallan & " Not Found", vbOKOnly, Nothing)
                        End If
                    End If
                    ' Val reads the leading number of the cell's text and gives 0 for empty or
                    ' non-numeric cells, so such rows add nothing to the total.
                    cntTotalETDSPayment = cntTotalETDSPayment + Val(FileExcel.cells(LicenseValidator.CharIndex, 13).value)
                Next
                FileExcel = Nothing

                ' Only the key left in cntChallan from the last scanned row is passed to
                ' ComputeRowDifference. Example: column 13 amounts of 1000 and 2500 give a total
                ' of 3500. If ComputeRowDifference returns 4000 the import goes on; if it returns
                ' 3000 the import stops with the message below.
                Tmprow = ComputeRowDifference(CInt(Val(cntChallan)))
                If cntTotalETDSPayment <= Tmprow Then
                    ' The wait message is closed on both outcomes; the copy loop shows it again
                    ' for each row it writes.
                    AppStartup.CloseWaitMessage()
                Else
                    AppStartup.CloseWaitMessage()
                    MsgBox("Amount has been exceeded." & vbNewLine & "Please Revise The Excel Utility.", vbOKOnly, Nothing)
                    Exit Sub
                End If

                'Challan Book Property
                If ConfirmDocHasAllProp(RefFile) = False Then
                    ' Reached when ConfirmDocHasAllProp rejects RefFile; returning here leaves the
                    ' summary sheet unwritten and unsaved.
                    AppStartup.CloseWaitMessage()
                    MsgBox("File Property Not Found")
                    Exit Sub
                End If

                ' From here the copy target is SpreadsheetControl1's document, kept in
                ' AppStartup.SourceWorkbook, with AppStartup.SummarySheet as the sheet receiving
                ' rows.
                AppStartup.SourceWorkbook = SpreadsheetControl1.Document
                AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29541))
                Dim DataRange1Ex As Range = AppStartup.SummarySheet.GetDataRange()
                ' Count is the source row index in the DevExpress copy of the file. It starts at 3
                ' and advances once per target row.
                Dim Count As Integer = 3
                Dim cntfailed As Integer = 0
                For LicenseValidator.RetryCount = 1 To 700000
                    ' Counts summary rows from index 1, skipping row 0, until columns 0, 2 and 3
                    ' are all blank. cntfailed ends with the number shown in column 0 of the last
                    ' occupied row. Example: rows 1 to 4 filled and row 5 blank gives sr = 4, so
                    ' writing starts at row 5.
                    If Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText.ToString()) = "" And Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 2).DisplayText.ToString()) = "" And Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 3).DisplayText.ToString()) = "" Then Exit For
                    cntfailed = CInt(Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText.ToString()))
                    sr = sr + 1
                Next
                ' BeginUpdate on both documents batches the many cell writes below; each call is
                ' paired with EndUpdate after the copy loop.
                AppStartup.SourceWorkbook.BeginUpdate()
                _addedRowCount = 0
                AppStartup.TargetWorkbook = SpreadsheetControl2.Document
                AppStartup.SettingsSheet = AppStartup.TargetWorkbook.Worksheets(StringDecoder.ReadString(33773))
                AppStartup.TargetWorkbook.BeginUpdate()

                'Challan Book Copy
                Dim WorksheetG As Worksheet = AppStartup.SettingsSheet
                ' Visits ECRowCnt - 3 target rows starting at the first free one. With ECRowCnt =
                ' 6 and sr = 4, that is target rows 5, 6 and 7, read from source rows 3, 4 and 5.
                For LicenseValidator.RetryCount = sr + 1 To (sr + 1) + (ECRowCnt - 4)
                    ' Continues the serial numbering from the last occupied row: if column 0 there
                    ' showed 12, the new rows get 13, 14 and 15. It increments even when the
                    ' source row turns out to be blank below.
                    cntfailed = cntfailed + 1
                    ' Runs exactly once, for source row Count. The Exit For below skips only this
                    ' row when its column 0 is blank, and the outer loop moves on.
                    For LicenseValidator.CharIndex = Count To Count
                        If WorksheetG.Cells(LicenseValidator.CharIndex, 0).DisplayText = "" Then Exit For
                        AppStartup.ShowWaitMessage(StringDecoder.ReadString(36304) & CStr(_addedRowCount + 1))
                        ' Column 0 receives the serial number, while columns 1 to 15 are copied as
                        ' displayed text to the same indexes.
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).SetValue(cntfailed)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 1).SetValue(WorksheetG.Cells(LicenseValidator.CharIndex, 1).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 2).SetValue(WorksheetG.Cells(LicenseValidator.CharIndex, 2).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 3).SetValue(WorksheetG.Cells(LicenseValidator.CharIndex, 3).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).SetValue(WorksheetG.Cells(LicenseValidator.CharIndex, 4).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 5).SetValue(WorksheetG.Cells(LicenseValidator.CharIndex, 5).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 6).SetValue(WorksheetG.Cells(LicenseValidator.CharIndex, 6).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 7).SetValue(WorksheetG.Cells(LicenseValidator.CharIndex, 7).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).SetValue(WorksheetG.Cells(LicenseValidator.CharIndex, 8).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 9).SetValue(WorksheetG.Cells(LicenseValidator.CharIndex, 9).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 10).SetValue(WorksheetG.Cells(LicenseValidator.CharIndex, 10).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 11).SetValue(WorksheetG.Cells(LicenseValidator.CharIndex, 11).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 12).SetValue(WorksheetG.Cells(LicenseValidator.CharIndex, 12).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 13).SetValue(WorksheetG.Cells(LicenseValidator.CharIndex, 13).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 14).SetValue(WorksheetG.Cells(LicenseValidator.CharIndex, 14).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 15).SetValue(WorksheetG.Cells(LicenseValidator.CharIndex, 15).DisplayText)
                        ' Column 21 of each imported row is stamped with a fixed string.
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 21).SetValue(StringDecoder.ReadString(28087))
                        _addedRowCount = _addedRowCount + 1
                        ' d is the zero-based row index plus 1, the one-based row number a
                        ' reference string uses. The reference built from it covers the imported
                        ' row, which is then filled light green.
                        d = CStr(LicenseValidator.RetryCount + 1)
                        cmdChallan = StringDecoder.ReadString(34644) & d & StringDecoder.ReadString(36335) & d
                        AppStartup.SummarySheet.Range(cmdChallan).FillColor = Color.LightGreen
                    Next
                    Count = Count + 1
                Next
                WorksheetG = Nothing
                AppStartup.CloseWaitMessage()
                AppStartup.SourceWorkbook.EndUpdate()
                AppStartup.TargetWorkbook.EndUpdate()
                ' Invokes the method named by ReadString(9405) on the automation workbook with one
                ' named argument set to False, then drops the reference. This happens only after
                ' all copying is done.
                NewLateBinding.LateCall(_sheetData, Nothing, StringDecoder.ReadString(9405), New Object() {False}, New String() {StringDecoder.ReadString(36340)}, Nothing, Nothing, True)
                _sheetData = Nothing
            ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29164) Then
                Dim LoadRef As Boolean
                ' This branch makes no sheet check through the automation object; it reads rows
                ' only from the copy loaded into SpreadsheetControl2.
                LoadRef = SpreadsheetControl2.Document.LoadDocument(RefFile, DocumentFormat.Xlsm)
                ' dt gets one row per source row: the key as Integer, the amount as Double, and a
                ' third Double column. The third column is set to 0 at first and later receives
                ' the allowed amount for the key.
                dt = New DataTable()
                dt.Columns.Add(StringDecoder.ReadString(24119), GetType(Integer))
                dt.Columns.Add(StringDecoder.ReadString(36363), GetType(Double))
                Dim TotalAmount As DataColumn = dt.Columns.Add(StringDecoder.ReadString(36390), GetType(Double))

                AppStartup.TargetWorkbook = SpreadsheetControl2.Document
                ' The source sheet here is fetched by the same name that is later used for the
                ' summary sheet in SpreadsheetControl1.
                AppStartup.SettingsSheet = AppStartup.TargetWorkbook.Worksheets(StringDecoder.ReadString(29541))
                AppStartup.TargetWorkbook.BeginUpdate()
                Dim WorksheetG As Worksheet = AppStartup.SettingsSheet
                ' Scans DevExpress rows from index 3 until column 0 is blank, taking the key from
                ' column 18 and the amount from column 15.
                For LicenseValidator.CharIndex = 3 To 200000
                    If WorksheetG.Cells(LicenseValidator.CharIndex, 0).DisplayText = "" Then
                        ECRowCnt = LicenseValidator.CharIndex
                        Exit For
                    End If
                    r = dt.NewRow()
                    cntChallan = WorksheetG.Cells(LicenseValidator.CharIndex, 18).DisplayText
                    If cntChallan > 0 Then
                        If Not _lookupMap.ContainsValue(CInt(cntChallan)) Then
                            MsgBox("Invoice For FY " & cntChallan & " Not Found", vbOKOnly, Nothing)
                        End If
                    End If
                    cntTotalETDSPayment = cntTotalETDSPayment + Val(WorksheetG.Cells(LicenseValidator.CharIndex, 15).DisplayText)
                    r(StringDecoder.ReadString(24119)) = cntChallan
                    r(StringDecoder.ReadString(36363)) = Val(WorksheetG.Cells(LicenseValidator.CharIndex, 15).DisplayText)
                    r(StringDecoder.ReadString(36390)) = 0
                    dt.Rows.Add(r)
                Next
                dt.AcceptChanges()
                WorksheetG = Nothing
                ' datav sorts the rows by the expression from ReadString(36419). ToTable(True,
                ' key) then yields one row per distinct key.
                datav = New DataView(dt)
                datav.Sort = StringDecoder.ReadString(36419)
                Valid = True
                FailedPan = ""
                ' Checks each distinct key on its own. AllowedAmount comes from
                ' ComputeRowDifference, and cntTotalETDSPayment comes from Compute with the
                ' expression from ReadString(36444), over rows matching a filter built from the
                ' key. Example: rows keyed 5, 5 and 7 give two passes, one for 5 and one for 7.
                For Each BankChallanCnt In datav.ToTable(True, StringDecoder.ReadString(24119)).Rows
                    AllowedAmount = ComputeRowDifference(CInt(Val(BankChallanCnt(StringDecoder.ReadString(24119)))))
                    cntTotalETDSPayment = Val(LicenseValidator.ToSafeString(datav.ToTable().Compute(StringDecoder.ReadString(36444), StringDecoder.ReadString(36481) & CStr(Val(BankChallanCnt(StringDecoder.ReadString(24119)))) & "")))
                    ' dt.Select returns every row matching the key filter; only the first of them
                    ' receives AllowedAmount.
                    dt.Select(StringDecoder.ReadString(36481) & CStr(Val(BankChallanCnt(StringDecoder.ReadString(24119)))) & "")(0)(StringDecoder.ReadString(36390)) = AllowedAmount
                    ' Valid is set on every pass, so after the loop it holds the result of the
                    ' last key checked. FailedPan collects every key that failed.
                    If cntTotalETDSPayment <= AllowedAmount Then
                        AppStartup.CloseWaitMessage()
                        Valid = True
                    Else
                        Valid = False
                        FailedPan = FailedPan + CStr(Val(BankChallanCnt(StringDecoder.ReadString(24119)))) + StringDecoder.ReadString(31376)
                        ' With several distinct keys, a failure moves on to the next key. With a
                        ' single key the method returns at once, with no message and before
                        ' anything is written.
                        If datav.ToTable(True, StringDecoder.ReadString(24119)).Rows.Count > 1 Then
                            Continue For
                        Else
                            Exit Sub
                        End If
                    End If
                Next

                ' When Valid is False the collected keys are shown in one message, and the import
                ' still continues to the property check and the copy.
                If Valid = False Then
                    ' Each failed key was appended followed by ReadString(31376); dropping the
                    ' final character trims the end of the list before it is shown.
                    FailedPan = CStr(Microsoft.VisualBasic.Left(FailedPan, FailedPan.Length - 1))
                    MsgBox(StringDecoder.ReadString(36504) & FailedPan & StringDecoder.ReadString(36577), vbOKOnly, Nothing)
                End If

                If ConfirmDocHasAllProp(RefFile) = False Then
                    AppStartup.CloseWaitMessage()
                    MsgBox("File Property Not Found")
                    Exit Sub
                End If
                AppStartup.SourceWorkbook = SpreadsheetControl1.Document
                AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29541))
                Dim DataRange1Ex As Range = AppStartup.SummarySheet.GetDataRange()
                AppStartup.SourceWorkbook.BeginUpdate()
                Dim Count As Integer = 3
                For LicenseValidator.RetryCount = 1 To 700000
                    ' In this branch a summary row counts as occupied while column 4 or column 2
                    ' has text.
                    If Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText.ToString()) = "" And Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 2).DisplayText.ToString()) = "" Then
                        Exit For
                    End If
                    sr = sr + 1
                Next

                ' Challan Book Copy
                _addedRowCount = 0
                AppStartup.SourceWorkbook.BeginUpdate()

                _addedRowCount = 0
                ' Here source rows start at index 2 and the target loop runs ECRowCnt - 1 times.
                ' Example: data in rows 3 to 5 gives ECRowCnt = 6 and five passes over source rows
                ' 2 to 6. Row 2 is copied if its column 0 has text, and row 6 is skipped by the
                ' blank check.
                Count = 2
                Dim WorksheetH As Worksheet = AppStartup.SettingsSheet
                For LicenseValidator.RetryCount = sr + 1 To (sr + 1) + (ECRowCnt - 2)
                    For LicenseValidator.CharIndex = Count To Count
                        If WorksheetH.Cells(LicenseValidator.CharIndex, 0).DisplayText = "" Then Exit For
                        AppStartup.ShowWaitMessage(StringDecoder.ReadString(36304) & CStr(_addedRowCount))
                        ' Columns 0 to 21 copy to the same indexes, and source columns 21 to 23
                        ' are also written to target columns 29 to 31. Column 27 takes the fixed
                        ' marker string.
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 0).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 1).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 1).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 2).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 2).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 3).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 3).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 4).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 5).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 5).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 6).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 6).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 7).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 7).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 8).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 9).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 9).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 10).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 10).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 11).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 11).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 12).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 12).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 13).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 13).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 14).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 14).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 15).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 15).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 16).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 16).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 17).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 17).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 18).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 18).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 19).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 19).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 20).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 20).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 21).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 21).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 29).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 21).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 30).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 22).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 31).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 23).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 27).SetValue(StringDecoder.ReadString(28087))
                        _addedRowCount = _addedRowCount + 1
                        d = CStr(LicenseValidator.RetryCount + 1)
                        cmdChallan = StringDecoder.ReadString(34644) & d & StringDecoder.ReadString(36612) & d
                        AppStartup.SummarySheet.Range(cmdChallan).FillColor = Color.LightGreen
                    Next
                    Count = Count + 1
                Next
                WorksheetH = Nothing
                AppStartup.TargetWorkbook.EndUpdate()
                AppStartup.SourceWorkbook.EndUpdate()
                NewLateBinding.LateCall(_sheetData, Nothing, StringDecoder.ReadString(9405), New Object() {False}, New String() {StringDecoder.ReadString(36340)}, Nothing, Nothing, True)
                _sheetData = Nothing
            ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
                ' Same CallByName check as the 26Q branch, but on the sheet at index 3 and against
                ' the name of this branch's data sheet. On a mismatch it shows a message and
                ' returns.
                If CallByName(_sheetData.sheets(3), StringDecoder.ReadString(35883), CallType.Get) <> StringDecoder.ReadString(34082) Then
                    MsgBox(StringDecoder.ReadString(36617), vbOKOnly, Nothing)
                    Exit Sub
                End If
                Dim LoadRef As Boolean
                LoadRef = SpreadsheetControl2.Document.LoadDocument(RefFile, DocumentFormat.Xlsm)
                ' Builds the same key and amount table as the previous branch, from this branch's
                ' data sheet, with the key in column 18 and the amount in column 15.
                dt = New DataTable()
                dt.Columns.Add(StringDecoder.ReadString(24119), GetType(Integer))
                Dim TotalAmount As DataColumn = dt.Columns.Add(StringDecoder.ReadString(36363), GetType(Double))
                dt.Columns.Add(StringDecoder.ReadString(36390), GetType(Double))
                AppStartup.TargetWorkbook = SpreadsheetControl2.Document
                AppStartup.SettingsSheet = AppStartup.TargetWorkbook.Worksheets(StringDecoder.ReadString(34082))
                AppStartup.TargetWorkbook.BeginUpdate()
                Dim WorksheetG As Worksheet = AppStartup.SettingsSheet
                For LicenseValidator.CharIndex = 3 To 200000
                    If WorksheetG.Cells(LicenseValidator.CharIndex, 0).DisplayText = "" Then
                        ECRowCnt = LicenseValidator.CharIndex
                        Exit For
                    End If
                    r = dt.NewRow()
                    cntChallan = WorksheetG.Cells(LicenseValidator.CharIndex, 18).DisplayText
                    If cntChallan > 0 Then
                        If Not _lookupMap.ContainsValue(CInt(cntChallan)) Then
                            MsgBox("Invoice For FY " & cntChallan & " Not Found", vbOKOnly, Nothing)
                        End If
                    End If
                    cntTotalETDSPayment = cntTotalETDSPayment + Val(WorksheetG.Cells(LicenseValidator.CharIndex, 15).DisplayText)
                    r(StringDecoder.ReadString(24119)) = cntChallan
                    r(StringDecoder.ReadString(36363)) = Val(WorksheetG.Cells(LicenseValidator.CharIndex, 15).DisplayText)
                    r(StringDecoder.ReadString(36390)) = 0
                    dt.Rows.Add(r)
                Next
                dt.AcceptChanges()
                WorksheetG = Nothing
                datav = New DataView(dt)
                datav.Sort = StringDecoder.ReadString(36419)
                ' Per-key check as in the previous branch, except that each failing key gets its
                ' own message at once and no list is kept. With more than one distinct key the
                ' import still goes ahead after the messages.
                For Each BankChallanCnt In datav.ToTable(True, StringDecoder.ReadString(24119)).Rows
                    AllowedAmount = ComputeRowDifference(CInt(Val(BankChallanCnt(StringDecoder.ReadString(24119)))))
                    cntTotalETDSPayment = Val(LicenseValidator.ToSafeString(datav.ToTable().Compute(StringDecoder.ReadString(36444), StringDecoder.ReadString(36481) & CStr(Val(BankChallanCnt(StringDecoder.ReadString(24119)))) & "")))
                    dt.Select(StringDecoder.ReadString(36481) & CStr(Val(BankChallanCnt(StringDecoder.ReadString(24119)))) & "")(0)(StringDecoder.ReadString(36390)) = AllowedAmount
                    If cntTotalETDSPayment <= AllowedAmount Then
                        AppStartup.CloseWaitMessage()
                    Else
                        AppStartup.CloseWaitMessage()
                        Dim message As MsgBoxResult = MsgBox(StringDecoder.ReadString(36504) & CStr(Val(BankChallanCnt(StringDecoder.ReadString(24119)))) & StringDecoder.ReadString(36577), vbOKOnly, Nothing)
                        If datav.ToTable(True, StringDecoder.ReadString(24119)).Rows.Count > 1 Then
                            Continue For
                        Else
                            Exit Sub
                        End If
                    End If
                Next
                If ConfirmDocHasAllProp(RefFile) = False Then
                    AppStartup.CloseWaitMessage()
                    MsgBox("File Property Not Found")
                    Exit Sub
                End If
                AppStartup.SourceWorkbook = SpreadsheetControl1.Document
                AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29541))
                Dim DataRange1Ex As Range = AppStartup.SummarySheet.GetDataRange()
                AppStartup.SourceWorkbook.BeginUpdate()
                ' The copy source starts at row 3, and the target loop runs ECRowCnt - 3 times,
                ' matching the scanned rows one to one.
                Dim ProceedCount As Integer = 3
                For LicenseValidator.RetryCount = 1 To 700000
                    ' A summary row counts as occupied while column 4 or column 2 has text.
                    If Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText.ToString()) = "" And Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 2).DisplayText.ToString()) = "" Then
                        Exit For
                    End If
                    sr = sr + 1
                Next
                _addedRowCount = 0
                Dim dtg As DataTable = datav.ToTable(True, StringDecoder.ReadString(24119))
                Dim WorksheetH As Worksheet = AppStartup.SettingsSheet
                For LicenseValidator.RetryCount = sr + 1 To (sr + 1) + (ECRowCnt - 4)
                    For LicenseValidator.CharIndex = ProceedCount To ProceedCount
                        If WorksheetH.Cells(LicenseValidator.CharIndex, 0).DisplayText = "" Then Exit For
                        AppStartup.ShowWaitMessage(StringDecoder.ReadString(36304) & CStr(_addedRowCount))
                        ' Columns 0 to 20 copy to the same indexes, source 21 to 29 go to target
                        ' 28 to 36, and source 30 to 36 go to target 42 to 48. Column 27 takes the
                        ' marker string.
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 0).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 1).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 1).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 2).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 2).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 3).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 3).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 4).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 5).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 5).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 6).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 6).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 7).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 7).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 8).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 9).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 9).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 10).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 10).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 11).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 11).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 12).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 12).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 13).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 13).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 14).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 14).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 15).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 15).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 16).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 16).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 17).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 17).DisplayText)
                        Dim ExpectedDepositedAmount As Integer = CInt(Val(WorksheetH.Cells(LicenseValidator.CharIndex, 19).Value))
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 18).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 18).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 19).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 19).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 20).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 20).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 28).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 21).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 29).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 22).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 30).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 23).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 31).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 24).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 32).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 25).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 33).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 26).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 34).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 27).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 35).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 28).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 36).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 29).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 42).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 30).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 43).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 31).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 44).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 32).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 45).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 33).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 46).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 34).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 47).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 35).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 48).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 36).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 27).SetValue(StringDecoder.ReadString(28087))
                        _addedRowCount = _addedRowCount + 1
                        d = CStr(LicenseValidator.RetryCount + 1)
                        cmdChallan = StringDecoder.ReadString(34644) & d & StringDecoder.ReadString(36612) & d
                        AppStartup.SummarySheet.Range(cmdChallan).FillColor = Color.LightGreen
                    Next
                    ProceedCount = ProceedCount + 1
                Next

                WorksheetH = Nothing
                ' If the summary sheet is protected, protection is removed with the stored
                ' password after the rows are written. The Boolean result is not used.
                If AppStartup.SummarySheet.IsProtected Then
                    Dim unprotected As Boolean = AppStartup.SummarySheet.Unprotect(StringDecoder.ReadString(31643))
                End If
                AppStartup.CloseWaitMessage()
                AppStartup.SourceWorkbook.EndUpdate()
                AppStartup.TargetWorkbook.EndUpdate()
                NewLateBinding.LateCall(_sheetData, Nothing, StringDecoder.ReadString(9405), New Object() {False}, New String() {StringDecoder.ReadString(36340)}, Nothing, Nothing, True)
                _sheetData = Nothing
            ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
                Dim LoadRef As Boolean
                ' This branch uses the sheet named by ReadString(30733) both as the source in
                ' SpreadsheetControl2 and as the target in SpreadsheetControl1, and makes no sheet
                ' check through the automation object.
                LoadRef = SpreadsheetControl2.Document.LoadDocument(RefFile, DocumentFormat.Xlsm)
                AppStartup.TargetWorkbook = SpreadsheetControl2.Document
                AppStartup.SettingsSheet = AppStartup.TargetWorkbook.Worksheets(StringDecoder.ReadString(30733))
                AppStartup.TargetWorkbook.BeginUpdate()
                Dim WorksheetG As Worksheet = AppStartup.SettingsSheet
                For LicenseValidator.CharIndex = 3 To 200000
                    If WorksheetG.Cells(LicenseValidator.CharIndex, 0).DisplayText = "" Then
                        ECRowCnt = LicenseValidator.CharIndex
                        Exit For
                    End If
                    ' Takes the key from column 19 and the amount from column 16, keeping one
                    ' overall total as in the first branch.
                    cntChallan = WorksheetG.Cells(LicenseValidator.CharIndex, 19).DisplayText
                    If cntChallan > 0 Then
                        If Not _lookupMap.ContainsValue(CInt(cntChallan)) Then
                            MsgBox(StringDecoder.ReadString(36686) & cntChallan & " Not Found", vbOKOnly, Nothing)
                        End If
                    End If
                    cntTotalETDSPayment = cntTotalETDSPayment + Val(WorksheetG.Cells(LicenseValidator.CharIndex, 16).DisplayText)
                Next
                WorksheetG = Nothing
                ' As in the first branch, only the last scanned row's key is passed to
                ' ComputeRowDifference, and the single total is compared with its result.
                Tmprow = ComputeRowDifference(CInt(Val(cntChallan)))
                If cntTotalETDSPayment <= Tmprow Then
                    AppStartup.CloseWaitMessage()
                Else
                    AppStartup.CloseWaitMessage()
                    MsgBox("Amount has been exceeded." & vbNewLine & "Please Revise The Excel Utility.", vbOKOnly, Nothing)
                    Exit Sub
                End If
                If ConfirmDocHasAllProp(RefFile) = False Then
                    AppStartup.CloseWaitMessage()
                    MsgBox("File Property Not Found")
                    Exit Sub
                End If
                AppStartup.SourceWorkbook = SpreadsheetControl1.Document
                AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(30733))
                Dim DataRange1Ex As Range = AppStartup.SummarySheet.GetDataRange()
                Dim ProceedCount As Integer = 3
                AppStartup.SourceWorkbook.BeginUpdate()
                _addedRowCount = 0
                For LicenseValidator.RetryCount = 1 To 700000
                    ' Here a summary row counts as occupied while column 0 or column 4 has text.
                    If Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText.ToString()) = "" And Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText.ToString()) = "" Then
                        Exit For
                    End If
                    sr = sr + 1
                Next
                Dim WorksheetH As Worksheet = AppStartup.SettingsSheet
                ' Same row arithmetic as the first branch: ECRowCnt - 3 target rows, read from
                ' source rows starting at 3.
                For LicenseValidator.RetryCount = sr + 1 To (sr + 1) + (ECRowCnt - 4)
                    For LicenseValidator.CharIndex = ProceedCount To ProceedCount
                        If WorksheetH.Cells(LicenseValidator.CharIndex, 0).DisplayText = "" Then Exit For
                        AppStartup.ShowWaitMessage(StringDecoder.ReadString(36304) & CStr(_addedRowCount))
                        ' Columns 0 to 20 copy to the same indexes, source 21 to 23 go to target
                        ' 34 to 36, and source 24 to 26 go to target 42 to 44. Column 28 takes the
                        ' marker string.
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 0).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 1).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 1).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 2).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 2).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 3).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 3).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 4).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 5).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 5).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 6).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 6).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 7).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 7).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 8).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 9).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 9).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 10).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 10).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 11).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 11).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 12).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 12).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 13).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 13).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 14).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 14).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 15).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 15).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 16).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 16).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 17).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 17).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 18).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 18).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 19).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 19).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 20).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 20).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 34).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 21).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 35).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 22).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 36).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 23).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 42).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 24).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 43).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 25).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 44).SetValue(WorksheetH.Cells(LicenseValidator.CharIndex, 26).DisplayText)
                        AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 28).SetValue(StringDecoder.ReadString(28087))
                        _addedRowCount = _addedRowCount + 1
                        d = CStr(LicenseValidator.RetryCount + 1)
                        cmdChallan = StringDecoder.ReadString(34644) & d & StringDecoder.ReadString(36761) & d
                        AppStartup.SummarySheet.Range(cmdChallan).FillColor = Color.LightGreen
                    Next
                    ProceedCount = ProceedCount + 1
                Next

                WorksheetH = Nothing
                If AppStartup.SummarySheet.IsProtected Then
                    Dim unprotected As Boolean = AppStartup.SummarySheet.Unprotect(StringDecoder.ReadString(31643))
                End If
                AppStartup.TargetWorkbook.EndUpdate()
                AppStartup.SourceWorkbook.EndUpdate()
                NewLateBinding.LateCall(_sheetData, Nothing, StringDecoder.ReadString(9405), New Object() {False}, New String() {StringDecoder.ReadString(36340)}, Nothing, Nothing, True)
                _sheetData = Nothing
                AppStartup.CloseWaitMessage()
            End If

            ' Reached after any branch completes, and also when AppStartup.DownloadUrl matches no
            ' branch. In that case the summary workbook is saved unchanged.
            AppStartup.CloseWaitMessage()
            ' Writes SpreadsheetControl1's document, now holding the imported rows, to
            ' AppStartup.ActiveFilePath in xlsm format.
            SpreadsheetControl1.Document.SaveDocument(AppStartup.ActiveFilePath, DocumentFormat.Xlsm)
            ' DefaultDesktopOnly shows the box on the active desktop rather than owned by this
            ' form. After it is dismissed, End stops the whole application, so a successful import
            ' never returns control to the form.
            MessageBox.Show(StringDecoder.ReadString(36766) + System.Environment.NewLine + StringDecoder.ReadString(36821), StringDecoder.ReadString(29410), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
            End
        Catch ex As Exception
            ' Any failure lands here, including an unreadable file or a key that does not convert
            ' to a number. The wait message is closed, the exception text is shown, and nothing is
            ' saved.
            AppStartup.CloseWaitMessage()
            MsgBox(ex.Message.ToString, vbOKOnly, Nothing)
        End Try
    End Sub
End Class
