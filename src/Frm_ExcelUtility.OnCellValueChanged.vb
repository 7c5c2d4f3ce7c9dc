' Re-applies cell locking and fill colours each time a cell is edited in the spreadsheet control,
' so that which cells a user may type into follows the values just entered. The handler picks one
' of four layouts by comparing AppStartup.DownloadUrl with decoded strings. It then picks a
' worksheet branch by the active sheet's name, and finally a case by the new value or by other
' cells in the edited row. Each branch points the shared AppStartup workbook and sheet fields at
' SpreadsheetControl1's current document, batches its edits between BeginUpdate and EndUpdate, and
' lifts and restores sheet protection with one password string. Log entries bracket the work, and
' any exception ends in a message box.
Imports Activation
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet

Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Handles wires this method to CellValueChanged, so it runs once for each committed edit. e
    ''' carries the edited cell, its zero-based row index and the new value. Only the active sheet
    ''' of the stored workbook decides what happens, so an edit on a sheet whose name matches none
    ''' of the branches changes nothing except the two log entries.
    ''' </summary>
    Private Sub OnCellValueChanged(sender As Object, e As SpreadsheetCellEventArgs) Handles SpreadsheetControl1.CellValueChanged
        ' Every failure in the branches below ends in the single Catch at the bottom, which shows
        ' the message and returns, so the control's event never sees the exception.
        Try
            ' Opening log entry. Together with the closing WriteLog after the branches, it
            ' brackets each run. A run that throws writes only this opening entry, because the
            ' Catch does not log.
            AppStartup.WriteLog(StringDecoder.ReadString(30385), StringDecoder.ReadString(91227), StringDecoder.ReadString(30708))
            ' First dispatch level: the stored DownloadUrl is compared with four fixed strings,
            ' and each one selects its own sheet names and address layouts. When it matches none
            ' of them, no sheet is touched and only the two log lines are written.
            If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
                ' The active sheet name is read from the workbook already stored in AppStartup,
                ' before the next line refreshes that reference from the control. The test
                ' therefore relies on SourceWorkbook having been set to the control's document
                ' before this handler runs.
                If AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(31610) Then
                    ' Reassigning the shared reference keeps other code that reads
                    ' AppStartup.SourceWorkbook and DataSheet working on the document the user is
                    ' editing now. The same refresh is repeated at the top of every sheet branch
                    ' below.
                    AppStartup.SourceWorkbook = SpreadsheetControl1.Document
                    AppStartup.DataSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(31610))
                    ' Cells takes zero-based row and column indexes, so Cells(1, 2) is cell C2.
                    ' Its displayed text chooses between two lock layouts. A match gives the grey
                    ' layout that follows. Any other text, including an empty C2, gives the white
                    ' layout in the Else branch.
                    If AppStartup.DataSheet.Cells(1, 2).DisplayText = StringDecoder.ReadString(62722) Then
                        ' BeginUpdate holds back redraw and recalculation until the matching
                        ' EndUpdate, so the run of range edits below reaches the screen as one
                        ' change rather than one repaint per property.
                        AppStartup.SourceWorkbook.BeginUpdate()
                        ' Protection is lifted only when it is present, so the lock flags and
                        ' fills that follow can be changed whether the sheet arrived protected or
                        ' not.
                        If AppStartup.DataSheet.IsProtected Then
                            AppStartup.DataSheet.Unprotect(StringDecoder.ReadString(31643))
                        End If
                        ' Locked takes effect only while the sheet is protected. A range set True
                        ' stays read-only once protection is on, and a range set False becomes
                        ' editable. In this layout yellow marks the unlocked input ranges and grey
                        ' the locked ones, with one exception just below.
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91098)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91098)).FillColor = Color.Gray
                        ' This range is unlocked but still painted grey, so in the grey layout its
                        ' colour does not tell the user that it can be edited.
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91109)).Protection.Locked = False
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91109)).FillColor = Color.Gray
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91124)).Protection.Locked = False
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91124)).FillColor = Color.Yellow
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91139)).Protection.Locked = False
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91139)).FillColor = Color.Yellow
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91152)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91152)).FillColor = Color.Gray
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91167)).Protection.Locked = False
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91167)).FillColor = Color.Yellow
                        ' The last two ranges are locked and grey. The range read from entry 91212
                        ' is not touched in this layout, so it keeps whatever lock and fill the
                        ' white layout last gave it.
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91182)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91182)).FillColor = Color.Gray
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91197)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91197)).FillColor = Color.Gray
                        AppStartup.SourceWorkbook.EndUpdate()
                    Else
                        ' White layout: protection is lifted without first checking IsProtected.
                        ' The sequence then sets each listed range to locked and white, except
                        ' those it later unlocks and paints yellow. Protection is restored at the
                        ' end, so the unlocked ranges are the only editable ones.
                        AppStartup.SourceWorkbook.BeginUpdate()
                        AppStartup.DataSheet.Unprotect(StringDecoder.ReadString(31643))
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91098)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91098)).FillColor = Color.White
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91109)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91109)).FillColor = Color.White
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91124)).Protection.Locked = False
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91124)).FillColor = Color.Yellow
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91139)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91139)).FillColor = Color.White
                        ' This range was locked and painted white two steps earlier. The later
                        ' assignment wins, so it ends up unlocked and yellow. Range 91167 follows
                        ' the same pattern at the lines after it. When reordering these lines,
                        ' keep the final assignment for each range last, or the effective layout
                        ' changes.
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91109)).Protection.Locked = False
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91109)).FillColor = Color.Yellow
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91152)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91152)).FillColor = Color.White
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91167)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91167)).FillColor = Color.White
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91182)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91182)).FillColor = Color.White
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91197)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91197)).FillColor = Color.White
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91167)).Protection.Locked = False
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91167)).FillColor = Color.Yellow
                        ' Range 91212 is set only in the white layout, where it is locked and
                        ' white. The grey layout leaves it as it is.
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91212)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91212)).FillColor = Color.White
                        ' Protection is restored before the batch for this layout is closed,
                        ' so the lock flags set here are in force once it is drawn.
                        AppStartup.DataSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        AppStartup.SourceWorkbook.EndUpdate()
                    End If
                ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29510) Then
                    AppStartup.SourceWorkbook = SpreadsheetControl1.Document
                    AppStartup.ReportSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29510))
                    ' e.RowIndex is zero-based, like Cells, so column index 29 reads column AD and
                    ' index 47 reads column AV of the edited row. For an edit in sheet row 10
                    ' these are AD10 and AV10. DisplayText is the formatted text, so cell number
                    ' formats affect the comparisons below.
                    Dim statusText As String = AppStartup.ReportSheet.Cells(e.RowIndex, 29).DisplayText
                    Dim typeText As String = AppStartup.ReportSheet.Cells(e.RowIndex, 47).DisplayText
                    ' Adding 1 turns the zero-based row index into the one-based row number used
                    ' in A1 addresses. RowIndex 9 gives "10", so the address reads as the first
                    ' fragment, 10, the second fragment, 10, which limits the range to that one
                    ' row.
                    Dim rowNumber As String = CStr(e.Cell.RowIndex + 1)
                    Dim rangeAddress As String = StringDecoder.ReadString(34644) & rowNumber & StringDecoder.ReadString(50084) & rowNumber
                    ' Three cases follow. The first two need both AD and AV to match. The third
                    ' needs only AD. If AD matches 28448 while AV holds neither of the two type
                    ' strings, nothing is changed. VB's And evaluates both comparisons before
                    ' deciding.
                    If statusText = StringDecoder.ReadString(28448) And typeText = StringDecoder.ReadString(29815) Then
                        AppStartup.SourceWorkbook.BeginUpdate()
                        ' Both inner paths leave the sheet protected with the row range unlocked
                        ' and yellow. They differ only in whether Unprotect runs first. Protecting
                        ' after the change is what makes the unlocked range the editable part of
                        ' the row.
                        If AppStartup.ReportSheet.IsProtected Then
                            AppStartup.ReportSheet.Unprotect(StringDecoder.ReadString(31643))
                            AppStartup.ReportSheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.ReportSheet.Range(rangeAddress).FillColor = Color.Yellow
                            AppStartup.ReportSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        Else
                            AppStartup.ReportSheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.ReportSheet.Range(rangeAddress).FillColor = Color.Yellow
                            AppStartup.ReportSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        End If
                        AppStartup.SourceWorkbook.EndUpdate()
                    ElseIf statusText = StringDecoder.ReadString(28448) And typeText = StringDecoder.ReadString(29797) Then
                        rowNumber = CStr(e.Cell.RowIndex + 1)
                        rangeAddress = StringDecoder.ReadString(29815) & rowNumber & StringDecoder.ReadString(36612) & rowNumber
                        AppStartup.SourceWorkbook.BeginUpdate()
                        If AppStartup.ReportSheet.IsProtected Then
                            AppStartup.ReportSheet.Unprotect(StringDecoder.ReadString(31643))
                            AppStartup.ReportSheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.ReportSheet.Range(rangeAddress).FillColor = Color.Yellow
                            AppStartup.ReportSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        Else
                            AppStartup.ReportSheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.ReportSheet.Range(rangeAddress).FillColor = Color.Yellow
                            AppStartup.ReportSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        End If
                        AppStartup.SourceWorkbook.EndUpdate()
                        ' This is the only assignment to the field in this handler. It happens
                        ' after the batch is closed, so a failure inside the batch leaves the
                        ' field unchanged.
                        _changedCount = 1
                        ' The notice is shown after EndUpdate, so the unlocked span is already
                        ' visible when it appears. MessageBoxOptions.DefaultDesktopOnly shows it
                        ' on the active desktop rather than as a child of this form.
                        MessageBox.Show(StringDecoder.ReadString(49783), StringDecoder.ReadString(63932), MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button2, MessageBoxOptions.DefaultDesktopOnly)
                    ElseIf statusText = StringDecoder.ReadString(28087) Then
                        AppStartup.SourceWorkbook.BeginUpdate()
                        If AppStartup.ReportSheet.IsProtected Then
                            AppStartup.ReportSheet.Unprotect(StringDecoder.ReadString(31643))
                            AppStartup.ReportSheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.ReportSheet.Range(rangeAddress).FillColor = Color.LightGreen
                            AppStartup.ReportSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        Else
                            AppStartup.ReportSheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.ReportSheet.Range(rangeAddress).FillColor = Color.LightGreen
                            AppStartup.ReportSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        End If
                        AppStartup.SourceWorkbook.EndUpdate()
                    End If
                ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29541) Then
                    AppStartup.SourceWorkbook = SpreadsheetControl1.Document
                    AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29541))
                    ' Protecting on entry means the sheet is already protected when the value
                    ' tests run, so any matching case takes the path that unprotects first. A
                    ' value that matches no case still leaves the sheet protected.
                    If Not AppStartup.SummarySheet.IsProtected Then
                        AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                    End If
                    If e.Value.ToString() = StringDecoder.ReadString(28448) Then
                        ' Three spans of the edited row are built from the same row number.
                        ' thirdAddress is only unlocked and keeps its current fill, while
                        ' rangeAddress and secondAddress are unlocked and painted yellow.
                        Dim rowNumber As String = CStr(e.Cell.RowIndex + 1)
                        Dim rangeAddress As String = StringDecoder.ReadString(34644) & rowNumber & StringDecoder.ReadString(49244) & rowNumber
                        Dim secondAddress As String = StringDecoder.ReadString(29797) & rowNumber & StringDecoder.ReadString(36335) & rowNumber
                        Dim thirdAddress As String = StringDecoder.ReadString(50081) & rowNumber & StringDecoder.ReadString(50084) & rowNumber
                        AppStartup.SourceWorkbook.BeginUpdate()
                        If AppStartup.SummarySheet.IsProtected Then
                            AppStartup.SummarySheet.Unprotect(StringDecoder.ReadString(31643))
                            AppStartup.SummarySheet.Range(thirdAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(rangeAddress).FillColor = Color.Yellow
                            AppStartup.SummarySheet.Range(secondAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(secondAddress).FillColor = Color.Yellow
                            AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        Else
                            AppStartup.SummarySheet.Range(thirdAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(rangeAddress).FillColor = Color.Yellow
                            AppStartup.SummarySheet.Range(secondAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(secondAddress).FillColor = Color.Yellow
                            AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        End If
                        AppStartup.SourceWorkbook.EndUpdate()
                    ElseIf e.Value.ToString() = StringDecoder.ReadString(25585) Then
                        Dim rowNumber As String = CStr(e.Cell.RowIndex + 1)
                        Dim rangeAddress As String = StringDecoder.ReadString(34671) & rowNumber & StringDecoder.ReadString(68987) & rowNumber
                        Dim secondAddress As String = StringDecoder.ReadString(50081) & rowNumber & StringDecoder.ReadString(50084) & rowNumber
                        AppStartup.SourceWorkbook.BeginUpdate()
                        If AppStartup.SummarySheet.IsProtected Then
                            AppStartup.SummarySheet.Unprotect(StringDecoder.ReadString(31643))
                            AppStartup.SummarySheet.Range(secondAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(rangeAddress).FillColor = Color.Yellow
                            AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        Else
                            AppStartup.SummarySheet.Range(secondAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(rangeAddress).FillColor = Color.Yellow
                            AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        End If
                        AppStartup.SourceWorkbook.EndUpdate()
                    ElseIf e.Value.ToString() = StringDecoder.ReadString(28087) Then
                        Dim rowNumber As String = CStr(e.Cell.RowIndex + 1)
                        Dim rangeAddress As String = StringDecoder.ReadString(34644) & rowNumber & StringDecoder.ReadString(36335) & rowNumber
                        Dim secondAddress As String = StringDecoder.ReadString(50081) & rowNumber & StringDecoder.ReadString(50084) & rowNumber
                        AppStartup.SourceWorkbook.BeginUpdate()
                        If AppStartup.SummarySheet.IsProtected Then
                            AppStartup.SummarySheet.Unprotect(StringDecoder.ReadString(31643))
                            AppStartup.SummarySheet.Range(secondAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(rangeAddress).FillColor = Color.LightGreen
                            AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        Else
                            AppStartup.SummarySheet.Range(secondAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(rangeAddress).FillColor = Color.LightGreen
                            AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        End If
                        AppStartup.SourceWorkbook.EndUpdate()
                    End If
                ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29630) Then
                    AppStartup.SourceWorkbook = SpreadsheetControl1.Document
                    AppStartup.WriteLog(StringDecoder.ReadString(91300), StringDecoder.ReadString(91227), StringDecoder.ReadString(29630))
                    AppStartup.ArchiveSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29630))
                    ' As on the summary sheet, protecting on entry means the value cases below
                    ' always take their Unprotect path, and unmatched values leave the sheet
                    ' protected.
                    If Not AppStartup.ArchiveSheet.IsProtected Then
                        AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                    End If
                    ' Value 28199 keeps the row span locked but paints it yellow, so it is
                    ' highlighted without becoming editable. It also unlocks the fixed range,
                    ' which does not depend on the edited row.
                    If e.Value.ToString() = StringDecoder.ReadString(28199) Then
                        Dim rowNumber As String = CStr(e.Cell.RowIndex + 1)
                        Dim rangeAddress As String = StringDecoder.ReadString(34644) & rowNumber & StringDecoder.ReadString(37005) & rowNumber
                        ' fixedAddress contains no row number, so the same cells are unlocked
                        ' whichever row was edited. Both value cases unlock it, so it stays
                        ' editable after either one.
                        Dim fixedAddress As String = StringDecoder.ReadString(48805)
                        AppStartup.WriteLog(StringDecoder.ReadString(91315), StringDecoder.ReadString(91227), StringDecoder.ReadString(29630))
                        AppStartup.SourceWorkbook.BeginUpdate()
                        If AppStartup.ArchiveSheet.IsProtected Then
                            AppStartup.ArchiveSheet.Unprotect(StringDecoder.ReadString(31643))
                            AppStartup.ArchiveSheet.Range(rangeAddress).Protection.Locked = True
                            AppStartup.ArchiveSheet.Range(fixedAddress).Protection.Locked = False
                            AppStartup.ArchiveSheet.Range(rangeAddress).FillColor = Color.Yellow
                            AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        Else
                            AppStartup.ArchiveSheet.Range(rangeAddress).Protection.Locked = True
                            AppStartup.ArchiveSheet.Range(fixedAddress).Protection.Locked = False
                            AppStartup.ArchiveSheet.Range(rangeAddress).FillColor = Color.Yellow
                            AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        End If
                        AppStartup.SourceWorkbook.EndUpdate()
                    ElseIf e.Value.ToString() = StringDecoder.ReadString(28087) Then
                        Dim rowNumber As String = CStr(e.Cell.RowIndex + 1)
                        Dim rangeAddress As String = StringDecoder.ReadString(34644) & rowNumber & StringDecoder.ReadString(37005) & rowNumber
                        Dim fixedAddress As String = StringDecoder.ReadString(48805)
                        AppStartup.WriteLog(StringDecoder.ReadString(91300), StringDecoder.ReadString(91227), StringDecoder.ReadString(91330))
                        AppStartup.SourceWorkbook.BeginUpdate()
                        If AppStartup.ArchiveSheet.IsProtected Then
                            AppStartup.ArchiveSheet.Unprotect(StringDecoder.ReadString(31643))
                            AppStartup.ArchiveSheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.ArchiveSheet.Range(fixedAddress).Protection.Locked = False
                            AppStartup.ArchiveSheet.Range(rangeAddress).FillColor = Color.LightGreen
                            AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        Else
                            AppStartup.ArchiveSheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.ArchiveSheet.Range(fixedAddress).Protection.Locked = False
                            AppStartup.ArchiveSheet.Range(rangeAddress).FillColor = Color.LightGreen
                            AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        End If
                        AppStartup.SourceWorkbook.EndUpdate()
                        ' Written only after EndUpdate has returned, so this entry appears only
                        ' when the light-green change was fully applied.
                        AppStartup.WriteLog(StringDecoder.ReadString(91375), StringDecoder.ReadString(91227), StringDecoder.ReadString(91330))
                    End If
                ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29663) Then
                    AppStartup.SourceWorkbook = SpreadsheetControl1.Document
                    AppStartup.ArchiveSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29663))
                    If e.Value.ToString() = StringDecoder.ReadString(28199) Then
                        Dim rowNumber As String = CStr(e.Cell.RowIndex + 1)
                        Dim rangeAddress As String = StringDecoder.ReadString(34644) & rowNumber & StringDecoder.ReadString(37012) & rowNumber
                        Dim fixedAddress As String = StringDecoder.ReadString(91394)
                        AppStartup.SourceWorkbook.BeginUpdate()
                        If AppStartup.ArchiveSheet.IsProtected Then
                            AppStartup.ArchiveSheet.Unprotect(StringDecoder.ReadString(31643))
                            ' Locked before the yellow fill is applied. Both steps happen while
                            ' the sheet is unprotected, and the Protect call below makes the lock
                            ' take effect.
                            AppStartup.ArchiveSheet.Range(rangeAddress).Protection.Locked = True
                            AppStartup.ArchiveSheet.Range(fixedAddress).Protection.Locked = False
                            AppStartup.ArchiveSheet.Range(rangeAddress).FillColor = Color.Yellow
                            AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        Else
                            AppStartup.ArchiveSheet.Range(rangeAddress).Protection.Locked = True
                            AppStartup.ArchiveSheet.Range(fixedAddress).Protection.Locked = False
                            AppStartup.ArchiveSheet.Range(rangeAddress).FillColor = Color.Yellow
                            AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        End If
                        AppStartup.SourceWorkbook.EndUpdate()
                    ElseIf e.Value.ToString() = StringDecoder.ReadString(28087) Then
                        Dim rowNumber As String = CStr(e.Cell.RowIndex + 1)
                        Dim rangeAddress As String = StringDecoder.ReadString(34644) & rowNumber & StringDecoder.ReadString(37012) & rowNumber
                        Dim fixedAddress As String = StringDecoder.ReadString(91394)
                        AppStartup.SourceWorkbook.BeginUpdate()
                        If AppStartup.ArchiveSheet.IsProtected Then
                            AppStartup.ArchiveSheet.Unprotect(StringDecoder.ReadString(31643))
                            ' Light green marks the span as editable, consistent with the other
                            ' 28087 cases in this handler.
                            AppStartup.ArchiveSheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.ArchiveSheet.Range(fixedAddress).Protection.Locked = False
                            AppStartup.ArchiveSheet.Range(rangeAddress).FillColor = Color.LightGreen
                            AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        Else
                            AppStartup.ArchiveSheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.ArchiveSheet.Range(fixedAddress).Protection.Locked = False
                            AppStartup.ArchiveSheet.Range(rangeAddress).FillColor = Color.LightGreen
                            AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        End If
                        AppStartup.SourceWorkbook.EndUpdate()
                    End If
                ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29700) Then
                    AppStartup.SourceWorkbook = SpreadsheetControl1.Document
                    AppStartup.ArchiveSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29700))
                    If e.Value.ToString() = StringDecoder.ReadString(28199) Then
                        Dim rowNumber As String = CStr(e.Cell.RowIndex + 1)
                        Dim rangeAddress As String = StringDecoder.ReadString(34644) & rowNumber & StringDecoder.ReadString(48827) & rowNumber
                        Dim fixedAddress As String = StringDecoder.ReadString(48832)
                        AppStartup.SourceWorkbook.BeginUpdate()
                        If AppStartup.ArchiveSheet.IsProtected Then
                            AppStartup.ArchiveSheet.Unprotect(StringDecoder.ReadString(31643))
                            AppStartup.ArchiveSheet.Range(rangeAddress).Protection.Locked = True
                            AppStartup.ArchiveSheet.Range(fixedAddress).Protection.Locked = False
                            AppStartup.ArchiveSheet.Range(rangeAddress).FillColor = Color.Yellow
                            AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        Else
                            AppStartup.ArchiveSheet.Range(rangeAddress).Protection.Locked = True
                            AppStartup.ArchiveSheet.Range(fixedAddress).Protection.Locked = False
                            AppStartup.ArchiveSheet.Range(rangeAddress).FillColor = Color.Yellow
                            AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        End If
                        AppStartup.SourceWorkbook.EndUpdate()
                    ElseIf e.Value.ToString() = StringDecoder.ReadString(28087) Then
                        Dim rowNumber As String = CStr(e.Cell.RowIndex + 1)
                        Dim rangeAddress As String = StringDecoder.ReadString(34644) & rowNumber & StringDecoder.ReadString(48827) & rowNumber
                        Dim fixedAddress As String = StringDecoder.ReadString(48832)
                        AppStartup.SourceWorkbook.BeginUpdate()
                        If AppStartup.ArchiveSheet.IsProtected Then
                            AppStartup.ArchiveSheet.Unprotect(StringDecoder.ReadString(31643))
                            AppStartup.ArchiveSheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.ArchiveSheet.Range(fixedAddress).Protection.Locked = False
                            AppStartup.ArchiveSheet.Range(rangeAddress).FillColor = Color.LightGreen
                            AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        Else
                            AppStartup.ArchiveSheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.ArchiveSheet.Range(fixedAddress).Protection.Locked = False
                            AppStartup.ArchiveSheet.Range(rangeAddress).FillColor = Color.LightGreen
                            AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        End If
                        AppStartup.SourceWorkbook.EndUpdate()
                    End If
                End If
            ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29164) Then
                If AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(31610) Then
                    AppStartup.SourceWorkbook = SpreadsheetControl1.Document
                    AppStartup.DataSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(31610))
                    ' Same C2 test as in the first layout: row index 1 and column index 2 select
                    ' C2, and its display text picks the grey or white layout.
                    If AppStartup.DataSheet.Cells(1, 2).DisplayText = StringDecoder.ReadString(62722) Then
                        AppStartup.SourceWorkbook.BeginUpdate()
                        If AppStartup.DataSheet.IsProtected Then
                            AppStartup.DataSheet.Unprotect(StringDecoder.ReadString(31643))
                        End If
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91098)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91098)).FillColor = Color.Gray
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91109)).Protection.Locked = False
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91109)).FillColor = Color.Gray
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91124)).Protection.Locked = False
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91124)).FillColor = Color.Yellow
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91139)).Protection.Locked = False
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91139)).FillColor = Color.Yellow
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91152)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91152)).FillColor = Color.Gray
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91167)).Protection.Locked = False
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91167)).FillColor = Color.Yellow
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91182)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91182)).FillColor = Color.Gray
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91197)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91197)).FillColor = Color.Gray
                        AppStartup.SourceWorkbook.EndUpdate()
                    Else
                        AppStartup.SourceWorkbook.BeginUpdate()
                        ' As in the first layout, protection is lifted unconditionally here and
                        ' restored after the ranges are set. Ranges 91109 and 91167 end unlocked
                        ' and yellow because their later assignments win.
                        AppStartup.DataSheet.Unprotect(StringDecoder.ReadString(31643))
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91098)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91098)).FillColor = Color.White
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91109)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91109)).FillColor = Color.White
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91124)).Protection.Locked = False
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91124)).FillColor = Color.Yellow
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91139)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91139)).FillColor = Color.White
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91109)).Protection.Locked = False
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91109)).FillColor = Color.Yellow
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91152)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91152)).FillColor = Color.White
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91167)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91167)).FillColor = Color.White
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91182)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91182)).FillColor = Color.White
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91197)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91197)).FillColor = Color.White
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91167)).Protection.Locked = False
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91167)).FillColor = Color.Yellow
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91212)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91212)).FillColor = Color.White
                        AppStartup.DataSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        AppStartup.SourceWorkbook.EndUpdate()
                    End If
                ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29510) Then
                    AppStartup.SourceWorkbook = SpreadsheetControl1.Document
                    AppStartup.ReportSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29510))
                    ' Only column AV is read here. The status part of each test comes from
                    ' e.Value, so the edited cell itself, not column AD, decides the case.
                    Dim typeText As String = AppStartup.ReportSheet.Cells(e.RowIndex, 47).DisplayText
                    Dim rowNumber As String = CStr(e.Cell.RowIndex + 1)
                    Dim rangeAddress As String = StringDecoder.ReadString(34644) & rowNumber & StringDecoder.ReadString(49778) & rowNumber
                    ' e.Value.ToString() gives the new value as text. It is compared exactly with
                    ' the same status strings that column AD was compared with in the first
                    ' layout.
                    If e.Value.ToString() = StringDecoder.ReadString(28448) And typeText = StringDecoder.ReadString(29815) Then
                        AppStartup.SourceWorkbook.BeginUpdate()
                        If AppStartup.ReportSheet.IsProtected Then
                            AppStartup.ReportSheet.Unprotect(StringDecoder.ReadString(31643))
                            AppStartup.ReportSheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.ReportSheet.Range(rangeAddress).FillColor = Color.Yellow
                            AppStartup.ReportSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        Else
                            AppStartup.ReportSheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.ReportSheet.Range(rangeAddress).FillColor = Color.Yellow
                            AppStartup.ReportSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        End If
                        AppStartup.SourceWorkbook.EndUpdate()
                    ElseIf e.Value.ToString() = StringDecoder.ReadString(28448) And typeText = StringDecoder.ReadString(29797) Then
                        rowNumber = CStr(e.Cell.RowIndex + 1)
                        rangeAddress = StringDecoder.ReadString(50081) & rowNumber & StringDecoder.ReadString(50084) & rowNumber
                        Dim secondAddress As String = StringDecoder.ReadString(34641) & rowNumber & StringDecoder.ReadString(50089) & rowNumber
                        AppStartup.SourceWorkbook.BeginUpdate()
                        If AppStartup.ReportSheet.IsProtected Then
                            AppStartup.ReportSheet.Unprotect(StringDecoder.ReadString(31643))
                            AppStartup.ReportSheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.ReportSheet.Range(rangeAddress).FillColor = Color.Yellow
                            AppStartup.ReportSheet.Range(secondAddress).Protection.Locked = False
                            AppStartup.ReportSheet.Range(secondAddress).FillColor = Color.Yellow
                            AppStartup.ReportSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        Else
                            AppStartup.ReportSheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.ReportSheet.Range(rangeAddress).FillColor = Color.Yellow
                            AppStartup.ReportSheet.Range(secondAddress).Protection.Locked = False
                            AppStartup.ReportSheet.Range(secondAddress).FillColor = Color.Yellow
                            AppStartup.ReportSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        End If
                        AppStartup.SourceWorkbook.EndUpdate()
                        ' The notice comes after the batch is closed, as in the first layout, but
                        ' this layout does not set _changedCount.
                        MessageBox.Show(StringDecoder.ReadString(49783), StringDecoder.ReadString(63932), MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button2, MessageBoxOptions.DefaultDesktopOnly)
                    ElseIf e.Value.ToString() = StringDecoder.ReadString(28087) Then
                        AppStartup.SourceWorkbook.BeginUpdate()
                        If AppStartup.ReportSheet.IsProtected Then
                            AppStartup.ReportSheet.Unprotect(StringDecoder.ReadString(31643))
                            AppStartup.ReportSheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.ReportSheet.Range(rangeAddress).FillColor = Color.LightGreen
                            AppStartup.ReportSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        Else
                            AppStartup.ReportSheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.ReportSheet.Range(rangeAddress).FillColor = Color.LightGreen
                            AppStartup.ReportSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        End If
                        AppStartup.SourceWorkbook.EndUpdate()
                    End If
                ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29541) Then
                    AppStartup.SourceWorkbook = SpreadsheetControl1.Document
                    AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29541))
                    ' Value 28448 unlocks two spans and paints them yellow. Unlike the first
                    ' layout, this branch has no protect-on-entry step, so unmatched values leave
                    ' protection as it was.
                    If e.Value.ToString() = StringDecoder.ReadString(28448) Then
                        Dim rowNumber As String = CStr(e.Cell.RowIndex + 1)
                        Dim rangeAddress As String = StringDecoder.ReadString(34644) & rowNumber & StringDecoder.ReadString(49249) & rowNumber
                        Dim secondAddress As String = StringDecoder.ReadString(34674) & rowNumber & StringDecoder.ReadString(36612) & rowNumber
                        AppStartup.SourceWorkbook.BeginUpdate()
                        If AppStartup.SummarySheet.IsProtected Then
                            AppStartup.SummarySheet.Unprotect(StringDecoder.ReadString(31643))
                            AppStartup.SummarySheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(rangeAddress).FillColor = Color.Yellow
                            AppStartup.SummarySheet.Range(secondAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(secondAddress).FillColor = Color.Yellow
                            AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        Else
                            AppStartup.SummarySheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(rangeAddress).FillColor = Color.Yellow
                            AppStartup.SummarySheet.Range(secondAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(secondAddress).FillColor = Color.Yellow
                            AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        End If
                        AppStartup.SourceWorkbook.EndUpdate()
                    ElseIf e.Value.ToString() = StringDecoder.ReadString(25585) Then
                        Dim rowNumber As String = CStr(e.Cell.RowIndex + 1)
                        Dim rangeAddress As String = StringDecoder.ReadString(34644) & rowNumber & StringDecoder.ReadString(36612) & rowNumber
                        Dim secondAddress As String = StringDecoder.ReadString(34647) & rowNumber & StringDecoder.ReadString(79759) & rowNumber
                        AppStartup.SourceWorkbook.BeginUpdate()
                        If AppStartup.SummarySheet.IsProtected Then
                            AppStartup.SummarySheet.Unprotect(StringDecoder.ReadString(31643))
                            AppStartup.SummarySheet.Range(rangeAddress).Protection.Locked = True
                            AppStartup.SummarySheet.Range(rangeAddress).FillColor = Color.White
                            AppStartup.SummarySheet.Range(secondAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(secondAddress).FillColor = Color.Yellow
                            AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        Else
                            AppStartup.SummarySheet.Range(secondAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(secondAddress).FillColor = Color.Yellow
                            AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        End If
                        AppStartup.SourceWorkbook.EndUpdate()
                    ElseIf e.Value.ToString() = StringDecoder.ReadString(28087) Then
                        Dim rowNumber As String = CStr(e.Cell.RowIndex + 1)
                        Dim rangeAddress As String = StringDecoder.ReadString(34644) & rowNumber & StringDecoder.ReadString(36612) & rowNumber
                        AppStartup.SourceWorkbook.BeginUpdate()
                        If AppStartup.SummarySheet.IsProtected Then
                            AppStartup.SummarySheet.Unprotect(StringDecoder.ReadString(31643))
                            AppStartup.SummarySheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(rangeAddress).FillColor = Color.LightGreen
                            AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        Else
                            AppStartup.SummarySheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(rangeAddress).FillColor = Color.LightGreen
                            AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        End If
                        AppStartup.SourceWorkbook.EndUpdate()
                    End If
                End If
            ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
                If AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(31610) Then
                    AppStartup.SourceWorkbook = SpreadsheetControl1.Document
                    AppStartup.DataSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(31610))
                    ' Same C2 test and the same two lock layouts as in the first two layouts.
                    If AppStartup.DataSheet.Cells(1, 2).DisplayText = StringDecoder.ReadString(62722) Then
                        AppStartup.SourceWorkbook.BeginUpdate()
                        If AppStartup.DataSheet.IsProtected Then
                            AppStartup.DataSheet.Unprotect(StringDecoder.ReadString(31643))
                        End If
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91098)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91098)).FillColor = Color.Gray
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91109)).Protection.Locked = False
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91109)).FillColor = Color.Gray
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91124)).Protection.Locked = False
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91124)).FillColor = Color.Yellow
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91139)).Protection.Locked = False
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91139)).FillColor = Color.Yellow
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91152)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91152)).FillColor = Color.Gray
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91167)).Protection.Locked = False
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91167)).FillColor = Color.Yellow
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91182)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91182)).FillColor = Color.Gray
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91197)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91197)).FillColor = Color.Gray
                        AppStartup.SourceWorkbook.EndUpdate()
                    Else
                        AppStartup.SourceWorkbook.BeginUpdate()
                        ' Protection is lifted unconditionally, as in the other white layouts. The
                        ' final Protect call before EndUpdate makes the unlocked ranges the only
                        ' editable ones.
                        AppStartup.DataSheet.Unprotect(StringDecoder.ReadString(31643))
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91098)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91098)).FillColor = Color.White
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91109)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91109)).FillColor = Color.White
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91124)).Protection.Locked = False
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91124)).FillColor = Color.Yellow
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91139)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91139)).FillColor = Color.White
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91109)).Protection.Locked = False
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91109)).FillColor = Color.Yellow
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91152)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91152)).FillColor = Color.White
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91167)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91167)).FillColor = Color.White
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91182)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91182)).FillColor = Color.White
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91197)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91197)).FillColor = Color.White
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91167)).Protection.Locked = False
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91167)).FillColor = Color.Yellow
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91212)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91212)).FillColor = Color.White
                        AppStartup.DataSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        AppStartup.SourceWorkbook.EndUpdate()
                    End If
                ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29510) Then
                    AppStartup.SourceWorkbook = SpreadsheetControl1.Document
                    AppStartup.ReportSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29510))
                    ' Column AV of the edited row, zero-based index 47, supplies the type half of
                    ' each test. The status half comes from the new value.
                    Dim typeText As String = AppStartup.ReportSheet.Cells(e.RowIndex, 47).DisplayText
                    Dim rowNumber As String = CStr(e.Cell.RowIndex + 1)
                    Dim rangeAddress As String = StringDecoder.ReadString(34644) & rowNumber & StringDecoder.ReadString(49778) & rowNumber
                    If e.Value.ToString() = StringDecoder.ReadString(28448) And typeText = StringDecoder.ReadString(29815) Then
                        AppStartup.SourceWorkbook.BeginUpdate()
                        If AppStartup.ReportSheet.IsProtected Then
                            AppStartup.ReportSheet.Unprotect(StringDecoder.ReadString(31643))
                            AppStartup.ReportSheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.ReportSheet.Range(rangeAddress).FillColor = Color.Yellow
                            AppStartup.ReportSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        Else
                            AppStartup.ReportSheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.ReportSheet.Range(rangeAddress).FillColor = Color.Yellow
                            AppStartup.ReportSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        End If
                        AppStartup.SourceWorkbook.EndUpdate()
                    ElseIf e.Value.ToString() = StringDecoder.ReadString(28448) And typeText = StringDecoder.ReadString(29797) Then
                        ' MsgBox runs before BeginUpdate and blocks until it is closed, so the row
                        ' changes appear only after the user dismisses it. In the first two
                        ' layouts the notice follows the changes.
                        MsgBox(StringDecoder.ReadString(49783))
                        rowNumber = CStr(e.Cell.RowIndex + 1)
                        rangeAddress = StringDecoder.ReadString(50081) & rowNumber & StringDecoder.ReadString(50084) & rowNumber
                        Dim secondAddress As String = StringDecoder.ReadString(34641) & rowNumber & StringDecoder.ReadString(50089) & rowNumber
                        AppStartup.SourceWorkbook.BeginUpdate()
                        If AppStartup.ReportSheet.IsProtected Then
                            AppStartup.ReportSheet.Unprotect(StringDecoder.ReadString(31643))
                            AppStartup.ReportSheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.ReportSheet.Range(rangeAddress).FillColor = Color.Yellow
                            AppStartup.ReportSheet.Range(secondAddress).Protection.Locked = False
                            AppStartup.ReportSheet.Range(secondAddress).FillColor = Color.Yellow
                            AppStartup.ReportSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        Else
                            AppStartup.ReportSheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.ReportSheet.Range(rangeAddress).FillColor = Color.Yellow
                            AppStartup.ReportSheet.Range(secondAddress).Protection.Locked = False
                            AppStartup.ReportSheet.Range(secondAddress).FillColor = Color.Yellow
                            AppStartup.ReportSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        End If
                        AppStartup.SourceWorkbook.EndUpdate()
                    ElseIf e.Value.ToString() = StringDecoder.ReadString(28087) Then
                        ' Recomputed with the same values as the lines before the tests, so this
                        ' case unlocks the same span that the first case does, painted light green
                        ' instead of yellow.
                        rowNumber = CStr(e.Cell.RowIndex + 1)
                        rangeAddress = StringDecoder.ReadString(34644) & rowNumber & StringDecoder.ReadString(49778) & rowNumber
                        AppStartup.SourceWorkbook.BeginUpdate()
                        If AppStartup.ReportSheet.IsProtected Then
                            AppStartup.ReportSheet.Unprotect(StringDecoder.ReadString(31643))
                            AppStartup.ReportSheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.ReportSheet.Range(rangeAddress).FillColor = Color.LightGreen
                            AppStartup.ReportSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        Else
                            AppStartup.ReportSheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.ReportSheet.Range(rangeAddress).FillColor = Color.LightGreen
                            AppStartup.ReportSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        End If
                        AppStartup.SourceWorkbook.EndUpdate()
                    End If
                ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29541) Then
                    AppStartup.SourceWorkbook = SpreadsheetControl1.Document
                    AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29541))
                    If e.Value.ToString() = StringDecoder.ReadString(28448) Then
                        Dim rowNumber As String = CStr(e.Cell.RowIndex + 1)
                        ' thirdAddress, built from fragments 49225 and 91405, is the extra span in
                        ' this layout. All three spans are unlocked and painted yellow for value
                        ' 28448.
                        Dim thirdAddress As String = StringDecoder.ReadString(49225) & rowNumber & StringDecoder.ReadString(91405) & rowNumber
                        Dim rangeAddress As String = StringDecoder.ReadString(34644) & rowNumber & StringDecoder.ReadString(49249) & rowNumber
                        Dim secondAddress As String = StringDecoder.ReadString(34674) & rowNumber & StringDecoder.ReadString(36612) & rowNumber
                        AppStartup.SourceWorkbook.BeginUpdate()
                        If AppStartup.SummarySheet.IsProtected Then
                            AppStartup.SummarySheet.Unprotect(StringDecoder.ReadString(31643))
                            AppStartup.SummarySheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(rangeAddress).FillColor = Color.Yellow
                            AppStartup.SummarySheet.Range(secondAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(secondAddress).FillColor = Color.Yellow
                            AppStartup.SummarySheet.Range(thirdAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(thirdAddress).FillColor = Color.Yellow
                            AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        Else
                            AppStartup.SummarySheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(rangeAddress).FillColor = Color.Yellow
                            AppStartup.SummarySheet.Range(secondAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(secondAddress).FillColor = Color.Yellow
                            AppStartup.SummarySheet.Range(thirdAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(thirdAddress).FillColor = Color.Yellow
                            AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        End If
                        AppStartup.SourceWorkbook.EndUpdate()
                    ElseIf e.Value.ToString() = StringDecoder.ReadString(25585) Then
                        ' Same rule as the second layout: on a protected sheet the main span is
                        ' locked and whitened and the second span unlocked. On an unprotected
                        ' sheet only the second span changes.
                        Dim rowNumber As String = CStr(e.Cell.RowIndex + 1)
                        Dim rangeAddress As String = StringDecoder.ReadString(34644) & rowNumber & StringDecoder.ReadString(36612) & rowNumber
                        Dim secondAddress As String = StringDecoder.ReadString(34647) & rowNumber & StringDecoder.ReadString(79759) & rowNumber
                        AppStartup.SourceWorkbook.BeginUpdate()
                        If AppStartup.SummarySheet.IsProtected Then
                            AppStartup.SummarySheet.Unprotect(StringDecoder.ReadString(31643))
                            AppStartup.SummarySheet.Range(rangeAddress).Protection.Locked = True
                            AppStartup.SummarySheet.Range(rangeAddress).FillColor = Color.White
                            AppStartup.SummarySheet.Range(secondAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(secondAddress).FillColor = Color.Yellow
                            AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        Else
                            AppStartup.SummarySheet.Range(secondAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(secondAddress).FillColor = Color.Yellow
                            AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        End If
                        AppStartup.SourceWorkbook.EndUpdate()
                    ElseIf e.Value.ToString() = StringDecoder.ReadString(28087) Then
                        Dim rowNumber As String = CStr(e.Cell.RowIndex + 1)
                        Dim rangeAddress As String = StringDecoder.ReadString(34644) & rowNumber & StringDecoder.ReadString(36612) & rowNumber
                        ' In this layout value 28087 also unlocks the span built from the same
                        ' fragments as thirdAddress in the 28448 case, and paints both spans light
                        ' green.
                        Dim secondAddress As String = StringDecoder.ReadString(49225) & rowNumber & StringDecoder.ReadString(91405) & rowNumber
                        AppStartup.SourceWorkbook.BeginUpdate()
                        If AppStartup.SummarySheet.IsProtected Then
                            AppStartup.SummarySheet.Unprotect(StringDecoder.ReadString(31643))
                            AppStartup.SummarySheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(rangeAddress).FillColor = Color.LightGreen
                            AppStartup.SummarySheet.Range(secondAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(secondAddress).FillColor = Color.LightGreen
                            AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        Else
                            AppStartup.SummarySheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(rangeAddress).FillColor = Color.LightGreen
                            AppStartup.SummarySheet.Range(secondAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(secondAddress).FillColor = Color.LightGreen
                            AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        End If
                        AppStartup.SourceWorkbook.EndUpdate()
                    End If
                End If
            ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
                ' The data sheet here is found under name key 32446, yet it gets the same grey and
                ' white lock layouts keyed off C2 as in the other layouts.
                If AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(32446) Then
                    AppStartup.SourceWorkbook = SpreadsheetControl1.Document
                    AppStartup.DataSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(32446))
                    If AppStartup.DataSheet.Cells(1, 2).DisplayText = StringDecoder.ReadString(62722) Then
                        AppStartup.SourceWorkbook.BeginUpdate()
                        If AppStartup.DataSheet.IsProtected Then
                            AppStartup.DataSheet.Unprotect(StringDecoder.ReadString(31643))
                        End If
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91098)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91098)).FillColor = Color.Gray
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91109)).Protection.Locked = False
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91109)).FillColor = Color.Gray
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91124)).Protection.Locked = False
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91124)).FillColor = Color.Yellow
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91139)).Protection.Locked = False
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91139)).FillColor = Color.Yellow
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91152)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91152)).FillColor = Color.Gray
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91167)).Protection.Locked = False
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91167)).FillColor = Color.Yellow
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91182)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91182)).FillColor = Color.Gray
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91197)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91197)).FillColor = Color.Gray
                        AppStartup.SourceWorkbook.EndUpdate()
                    Else
                        AppStartup.SourceWorkbook.BeginUpdate()
                        ' Unprotect is called without an IsProtected check, as in the other white
                        ' layouts. Protection is restored on the Protect line before EndUpdate.
                        AppStartup.DataSheet.Unprotect(StringDecoder.ReadString(31643))
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91098)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91098)).FillColor = Color.White
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91109)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91109)).FillColor = Color.White
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91124)).Protection.Locked = False
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91124)).FillColor = Color.Yellow
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91139)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91139)).FillColor = Color.White
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91109)).Protection.Locked = False
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91109)).FillColor = Color.Yellow
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91152)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91152)).FillColor = Color.White
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91167)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91167)).FillColor = Color.White
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91182)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91182)).FillColor = Color.White
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91197)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91197)).FillColor = Color.White
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91167)).Protection.Locked = False
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91167)).FillColor = Color.Yellow
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91212)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91212)).FillColor = Color.White
                        AppStartup.DataSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        AppStartup.SourceWorkbook.EndUpdate()
                    End If
                ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29510) Then
                    AppStartup.SourceWorkbook = SpreadsheetControl1.Document
                    AppStartup.ReportSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29510))
                    ' Same report sheet rules as the third layout, including the notice shown
                    ' before the changes for the second type value.
                    Dim typeText As String = AppStartup.ReportSheet.Cells(e.RowIndex, 47).DisplayText
                    Dim rowNumber As String = CStr(e.Cell.RowIndex + 1)
                    Dim rangeAddress As String = StringDecoder.ReadString(34644) & rowNumber & StringDecoder.ReadString(49778) & rowNumber
                    If e.Value.ToString() = StringDecoder.ReadString(28448) And typeText = StringDecoder.ReadString(29815) Then
                        AppStartup.SourceWorkbook.BeginUpdate()
                        If AppStartup.ReportSheet.IsProtected Then
                            AppStartup.ReportSheet.Unprotect(StringDecoder.ReadString(31643))
                            AppStartup.ReportSheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.ReportSheet.Range(rangeAddress).FillColor = Color.Yellow
                            AppStartup.ReportSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        Else
                            AppStartup.ReportSheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.ReportSheet.Range(rangeAddress).FillColor = Color.Yellow
                            AppStartup.ReportSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        End If
                        AppStartup.SourceWorkbook.EndUpdate()
                    ElseIf e.Value.ToString() = StringDecoder.ReadString(28448) And typeText = StringDecoder.ReadString(29797) Then
                        MsgBox(StringDecoder.ReadString(49783))
                        rowNumber = CStr(e.Cell.RowIndex + 1)
                        rangeAddress = StringDecoder.ReadString(50081) & rowNumber & StringDecoder.ReadString(50084) & rowNumber
                        Dim secondAddress As String = StringDecoder.ReadString(34641) & rowNumber & StringDecoder.ReadString(50089) & rowNumber
                        AppStartup.SourceWorkbook.BeginUpdate()
                        If AppStartup.ReportSheet.IsProtected Then
                            AppStartup.ReportSheet.Unprotect(StringDecoder.ReadString(31643))
                            AppStartup.ReportSheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.ReportSheet.Range(rangeAddress).FillColor = Color.Yellow
                            AppStartup.ReportSheet.Range(secondAddress).Protection.Locked = False
                            AppStartup.ReportSheet.Range(secondAddress).FillColor = Color.Yellow
                            AppStartup.ReportSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        Else
                            AppStartup.ReportSheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.ReportSheet.Range(rangeAddress).FillColor = Color.Yellow
                            AppStartup.ReportSheet.Range(secondAddress).Protection.Locked = False
                            AppStartup.ReportSheet.Range(secondAddress).FillColor = Color.Yellow
                            AppStartup.ReportSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        End If
                        AppStartup.SourceWorkbook.EndUpdate()
                    ElseIf e.Value.ToString() = StringDecoder.ReadString(28087) Then
                        rowNumber = CStr(e.Cell.RowIndex + 1)
                        rangeAddress = StringDecoder.ReadString(34644) & rowNumber & StringDecoder.ReadString(49778) & rowNumber
                        AppStartup.SourceWorkbook.BeginUpdate()
                        If AppStartup.ReportSheet.IsProtected Then
                            AppStartup.ReportSheet.Unprotect(StringDecoder.ReadString(31643))
                            AppStartup.ReportSheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.ReportSheet.Range(rangeAddress).FillColor = Color.LightGreen
                            AppStartup.ReportSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        Else
                            AppStartup.ReportSheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.ReportSheet.Range(rangeAddress).FillColor = Color.LightGreen
                            AppStartup.ReportSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        End If
                        AppStartup.SourceWorkbook.EndUpdate()
                    End If
                ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(30733) Then
                    AppStartup.SourceWorkbook = SpreadsheetControl1.Document
                    AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(30733))
                    If e.Value.ToString() = StringDecoder.ReadString(28448) Then
                        Dim rowNumber As String = CStr(e.Cell.RowIndex + 1)
                        ' Three spans again: rangeAddress ends at fragment 49254, thirdAddress
                        ' runs from 49213 to 79752, and secondAddress from 29815 to 36612. All are
                        ' unlocked and painted yellow for value 28448.
                        Dim rangeAddress As String = StringDecoder.ReadString(34644) & rowNumber & StringDecoder.ReadString(49254) & rowNumber
                        Dim thirdAddress As String = StringDecoder.ReadString(49213) & rowNumber & StringDecoder.ReadString(79752) & rowNumber
                        Dim secondAddress As String = StringDecoder.ReadString(29815) & rowNumber & StringDecoder.ReadString(36612) & rowNumber
                        AppStartup.SourceWorkbook.BeginUpdate()
                        If AppStartup.SummarySheet.IsProtected Then
                            AppStartup.SummarySheet.Unprotect(StringDecoder.ReadString(31643))
                            AppStartup.SummarySheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(rangeAddress).FillColor = Color.Yellow
                            AppStartup.SummarySheet.Range(secondAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(secondAddress).FillColor = Color.Yellow
                            AppStartup.SummarySheet.Range(thirdAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(thirdAddress).FillColor = Color.Yellow
                            AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        Else
                            AppStartup.SummarySheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(rangeAddress).FillColor = Color.Yellow
                            AppStartup.SummarySheet.Range(secondAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(secondAddress).FillColor = Color.Yellow
                            AppStartup.SummarySheet.Range(thirdAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(thirdAddress).FillColor = Color.Yellow
                            AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        End If
                        AppStartup.SourceWorkbook.EndUpdate()
                    ElseIf e.Value.ToString() = StringDecoder.ReadString(25585) Then
                        ' Value 25585 follows the same protected and unprotected rule as the
                        ' second and third layouts: the main span is locked and white only when
                        ' the sheet was protected, and the second span is unlocked and yellow in
                        ' both paths.
                        Dim rowNumber As String = CStr(e.Cell.RowIndex + 1)
                        Dim rangeAddress As String = StringDecoder.ReadString(34644) & rowNumber & StringDecoder.ReadString(36612) & rowNumber
                        Dim secondAddress As String = StringDecoder.ReadString(34647) & rowNumber & StringDecoder.ReadString(79759) & rowNumber
                        AppStartup.SourceWorkbook.BeginUpdate()
                        If AppStartup.SummarySheet.IsProtected Then
                            AppStartup.SummarySheet.Unprotect(StringDecoder.ReadString(31643))
                            AppStartup.SummarySheet.Range(rangeAddress).Protection.Locked = True
                            AppStartup.SummarySheet.Range(rangeAddress).FillColor = Color.White
                            AppStartup.SummarySheet.Range(secondAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(secondAddress).FillColor = Color.Yellow
                            AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        Else
                            AppStartup.SummarySheet.Range(secondAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(secondAddress).FillColor = Color.Yellow
                            AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        End If
                        AppStartup.SourceWorkbook.EndUpdate()
                    ElseIf e.Value.ToString() = StringDecoder.ReadString(28087) Then
                        Dim rowNumber As String = CStr(e.Cell.RowIndex + 1)
                        Dim rangeAddress As String = StringDecoder.ReadString(34644) & rowNumber & StringDecoder.ReadString(36612) & rowNumber
                        ' For value 28087 the second span starts at 49213 like thirdAddress above
                        ' but ends at fragment 49237 rather than 79752, so it can cover fewer or
                        ' more columns than the span unlocked for 28448.
                        Dim secondAddress As String = StringDecoder.ReadString(49213) & rowNumber & StringDecoder.ReadString(49237) & rowNumber
                        AppStartup.SourceWorkbook.BeginUpdate()
                        If AppStartup.SummarySheet.IsProtected Then
                            AppStartup.SummarySheet.Unprotect(StringDecoder.ReadString(31643))
                            AppStartup.SummarySheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(rangeAddress).FillColor = Color.LightGreen
                            AppStartup.SummarySheet.Range(secondAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(secondAddress).FillColor = Color.LightGreen
                            AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        Else
                            AppStartup.SummarySheet.Range(rangeAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(rangeAddress).FillColor = Color.LightGreen
                            AppStartup.SummarySheet.Range(secondAddress).Protection.Locked = False
                            AppStartup.SummarySheet.Range(secondAddress).FillColor = Color.LightGreen
                            AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                        End If
                        AppStartup.SourceWorkbook.EndUpdate()
                    End If
                End If
            End If
            ' Closing log entry. It is reached after any branch, including when no layout, sheet
            ' or value matched, but it is skipped when an exception jumps to the Catch.
            AppStartup.WriteLog(StringDecoder.ReadString(31538), StringDecoder.ReadString(91227), StringDecoder.ReadString(30708))
        Catch ex As Exception
            ' Only the exception's message is shown. No log entry is written, and the handler
            ' returns normally after the box is closed.
            MsgBox(ex.Message.ToString())
        End Try
    End Sub
End Class
