' Appends one new row below the last used row of a named report worksheet in the form's
' spreadsheet control, then opens part of that row for editing. The click handler picks one of
' four branches by comparing AppStartup.DownloadUrl with decoded strings. Each branch checks a
' selection cell and a year cell on AppStartup.DataSheet. If both pass, it writes a serial number
' and a "NO" flag into the new row, unlocks and shades a one-row range, and leaves the sheet
' protected. It relies on AppStartup.DataSheet already being set by other code, because this
' handler only assigns SourceWorkbook and ReportSheet.
Option Explicit On
Imports System.Data.OleDb
Imports WebtelDownload.Ext.AndExtention
Imports WebtelDownload.Ext.Vb
Imports ExcelTestVB.TDSConstant
Imports ExtExpress
Imports Express
Imports DevExpress.Spreadsheet
Imports WebtelDownload.WebSite
Imports Activation
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "DDO & TDS Correction"
    ''' <summary>
    ''' Runs when the add-challan menu item is clicked. If DownloadUrl matches none of the four
    ''' decoded values, the handler changes nothing and shows no message.
    ''' </summary>
    Private Sub AddChallanRow(sender As Object, e As EventArgs) Handles AddChallanMenuItem1.Click
        ' Stores the live document and the target sheet in shared AppStartup fields, so later code
        ' reading those fields works on this same sheet.
        AppStartup.SourceWorkbook = SpreadsheetControl1.Document
        AppStartup.ReportSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29510))
        Dim workTitle As Range

        ' The used data range sets where the new row goes. Its bottom row is treated as the last
        ' existing challan row.
        workTitle = AppStartup.ReportSheet.GetDataRange()
        Dim maxRowIndex As Integer = workTitle.BottomRowIndex
        ' Cell indexes are zero-based, so the new row sits directly under the last used row. For
        ' example, a bottom index of 24 gives RowIndex 25.
        Dim RowIndex As Integer = maxRowIndex + 1

        ' Range addresses are one-based, so the same row is written as RowIndex + 1. Continuing
        ' the example, RowIndex 25 becomes "26".
        Dim PrintRowIndex As String = (RowIndex + 1).ToString
        ' The next serial number is the displayed value in column A of the last row plus one. A
        ' last row showing "7" gives 8. Text with no leading digits, such as a header, gives Val 0
        ' and so a serial of 1.
        Dim maxSNo As Double = Val(AppStartup.ReportSheet.Cells(workTitle.BottomRowIndex, 0).DisplayText) + 1

        ' Reads the selection from row 16, column B of the data sheet. Each branch below compares
        ' it with the same two decoded values.
        Dim selectedvalue As String = AppStartup.DataSheet.Cells(15, 1).DisplayText
        If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
            ' Builds a single-row address from a decoded prefix, the row number, a decoded middle
            ' part and the row number again. Branches differ only in the middle part, which sets
            ' how far across the row is unlocked.
            Dim locking As String = StringDecoder.ReadString(34644) + PrintRowIndex + StringDecoder.ReadString(49595) + PrintRowIndex
            ' Strings.Left takes up to four characters, so a shorter or empty cell gives shorter text.
            ' Text like "2012-13" yields 2012, which passes the year check below.
            Dim finyear As String = Strings.Left(AppStartup.DataSheet.Cells(30, 1).DisplayText.ToString, 4)
            ' The new row is added only when the selection matches one of the two values and the
            ' year's leading number is at most 2012. Any other case shows a message and leaves the
            ' sheet untouched.
            If (selectedvalue = StringDecoder.ReadString(34644) Or selectedvalue = StringDecoder.ReadString(34677)) And Val(finyear) <= 2012 Then
                With AppStartup.SourceWorkbook
                    ' BeginUpdate and EndUpdate bracket all the edits so the control applies them
                    ' as one batch. EndUpdate is reached only after every edit in the block
                    ' succeeds.
                    .BeginUpdate()
                    ' A protected sheet is unprotected first because writing values and changing
                    ' cell locks on locked cells would otherwise fail.
                    If AppStartup.ReportSheet.IsProtected = True Then
                        AppStartup.ReportSheet.Unprotect("tdd")
                        AppStartup.ReportSheet.Cells(RowIndex, 29).SetValue("NO")
                        AppStartup.ReportSheet.Cells(RowIndex, 0).SetValue(maxSNo)
                        AppStartup.ReportSheet.Range(locking).Protection.Locked = False
                        AppStartup.ReportSheet.Range(locking).FillColor = Color.LightGreen
                        ' Protection is reapplied with the same key. The unlocked range stays
                        ' editable, and only object and scenario permissions are granted beyond
                        ' that.
                        AppStartup.ReportSheet.Protect("tdd", WorksheetProtectionPermissions.Objects Or WorksheetProtectionPermissions.Scenarios)
                    Else
                        AppStartup.ReportSheet.Cells(RowIndex, 0).SetValue(maxSNo)
                        AppStartup.ReportSheet.Cells(RowIndex, 29).SetValue("NO")
                        AppStartup.ReportSheet.Range(locking).Protection.Locked = False
                        AppStartup.ReportSheet.Range(locking).FillColor = Color.LightGreen
                        ' The unprotected path also ends by protecting the sheet, so the sheet is
                        ' protected after a successful add in both cases.
                        AppStartup.ReportSheet.Protect("tdd", WorksheetProtectionPermissions.Objects Or WorksheetProtectionPermissions.Scenarios)
                    End If
                    .EndUpdate()
                End With
            Else
                ' Reaching this means the selection or year check failed. The handler exits before
                ' any change is made.
                MsgBox("This option is not implemented.", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
        ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29164) Then
            ' Uses a different decoded middle part than the first branch, so the unlocked span
            ' ends at another column.
            Dim locking As String = StringDecoder.ReadString(34644) + PrintRowIndex + StringDecoder.ReadString(49778) + PrintRowIndex
            Dim finyear As String = Strings.Left(AppStartup.DataSheet.Cells(29, 1).DisplayText.ToString, 4)
            If (selectedvalue = StringDecoder.ReadString(34644) Or selectedvalue = StringDecoder.ReadString(34677)) And Val(finyear) <= 2012 Then
                With AppStartup.SourceWorkbook
                    .BeginUpdate()
                    If AppStartup.ReportSheet.IsProtected = True Then
                        AppStartup.ReportSheet.Unprotect("tdd")
                        AppStartup.ReportSheet.Cells(RowIndex, 0).SetValue(maxSNo)
                        AppStartup.ReportSheet.Cells(RowIndex, 29).SetValue("NO")
                        AppStartup.ReportSheet.Range(locking).Protection.Locked = False
                        AppStartup.ReportSheet.Range(locking).FillColor = Color.LightGreen
                        AppStartup.ReportSheet.Protect("tdd", WorksheetProtectionPermissions.Objects Or WorksheetProtectionPermissions.Scenarios)
                    Else
                        AppStartup.ReportSheet.Cells(RowIndex, 0).SetValue(maxSNo)
                        AppStartup.ReportSheet.Cells(RowIndex, 29).SetValue("NO")
                        AppStartup.ReportSheet.Range(locking).Protection.Locked = False
                        AppStartup.ReportSheet.Range(locking).FillColor = Color.LightGreen
                        AppStartup.ReportSheet.Protect("tdd", WorksheetProtectionPermissions.Objects Or WorksheetProtectionPermissions.Scenarios)
                    End If
                    .EndUpdate()
                End With
            Else
                MsgBox("This option is not implemented.", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
        ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
            Dim locking As String = StringDecoder.ReadString(34644) + PrintRowIndex + StringDecoder.ReadString(49778) + PrintRowIndex
            Dim finyear As String = Strings.Left(AppStartup.DataSheet.Cells(29, 1).DisplayText.ToString, 4)
            If (selectedvalue = StringDecoder.ReadString(34644) Or selectedvalue = StringDecoder.ReadString(34677)) And Val(finyear) <= 2012 Then
                With AppStartup.SourceWorkbook
                    .BeginUpdate()
                    If AppStartup.ReportSheet.IsProtected = True Then
                        ' The result of Unprotect is stored but not read. The writes that follow
                        ' run whatever that result is.
                        Dim unprotected As Boolean = AppStartup.ReportSheet.Unprotect("tdd")
                        AppStartup.ReportSheet.Cells(RowIndex, 0).SetValue(maxSNo)
                        AppStartup.ReportSheet.Cells(RowIndex, 29).SetValue("NO")
                        AppStartup.ReportSheet.Range(locking).Protection.Locked = False
                        AppStartup.ReportSheet.Range(locking).FillColor = Color.LightGreen
                        AppStartup.ReportSheet.Protect("tdd", WorksheetProtectionPermissions.Objects Or WorksheetProtectionPermissions.Scenarios)
                    Else
                        AppStartup.ReportSheet.Cells(RowIndex, 0).SetValue(maxSNo)
                        AppStartup.ReportSheet.Cells(RowIndex, 29).SetValue("NO")
                        AppStartup.ReportSheet.Range(locking).Protection.Locked = False
                        AppStartup.ReportSheet.Range(locking).FillColor = Color.LightGreen
                        AppStartup.ReportSheet.Protect("tdd", WorksheetProtectionPermissions.Objects Or WorksheetProtectionPermissions.Scenarios)
                    End If
                    .EndUpdate()
                End With
            Else
                MsgBox("This option is not implemented.", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
        ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
            Dim locking As String = StringDecoder.ReadString(34644) + PrintRowIndex + StringDecoder.ReadString(48827) + PrintRowIndex
            Dim finyear As String = Strings.Left(AppStartup.DataSheet.Cells(29, 1).DisplayText.ToString, 4)
            If (selectedvalue = StringDecoder.ReadString(34644) Or selectedvalue = StringDecoder.ReadString(34677)) And Val(finyear) <= 2012 Then
                With AppStartup.SourceWorkbook
                    .BeginUpdate()
                    If AppStartup.ReportSheet.IsProtected = True Then
                        Dim unprotected As Boolean = AppStartup.ReportSheet.Unprotect("tdd")
                        AppStartup.ReportSheet.Cells(RowIndex, 0).SetValue(maxSNo)
                        ' The flag moves one column right compared with the other branches. It
                        ' still sits next to the serial number written into column A of the same
                        ' new row.
                        AppStartup.ReportSheet.Cells(RowIndex, 30).SetValue("NO")
                        AppStartup.ReportSheet.Range(locking).Protection.Locked = False
                        AppStartup.ReportSheet.Range(locking).FillColor = Color.LightGreen
                        AppStartup.ReportSheet.Protect("tdd", WorksheetProtectionPermissions.Objects Or WorksheetProtectionPermissions.Scenarios)
                    Else
                        AppStartup.ReportSheet.Cells(RowIndex, 0).SetValue(maxSNo)
                        AppStartup.ReportSheet.Cells(RowIndex, 30).SetValue("NO")
                        AppStartup.ReportSheet.Range(locking).Protection.Locked = False
                        AppStartup.ReportSheet.Range(locking).FillColor = Color.LightGreen
                        AppStartup.ReportSheet.Protect("tdd", WorksheetProtectionPermissions.Objects Or WorksheetProtectionPermissions.Scenarios)
                    End If
                    ' Closes the batch opened by BeginUpdate. After this the new row shows with
                    ' its green editable cells.
                    .EndUpdate()
                End With
            Else
                MsgBox("This option is not implemented.", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
        End If
    End Sub
#End Region

End Class
