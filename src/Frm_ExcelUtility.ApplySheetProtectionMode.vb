' Sets the lock state and fill colour of a fixed group of ranges on one data worksheet in the
' form's spreadsheet control, using one of two layouts. AppStartup.DownloadUrl picks one of four
' branches. Each branch checks the active sheet's name, points the shared
' AppStartup.SourceWorkbook and AppStartup.DataSheet fields at SpreadsheetControl1's document and
' that sheet, and then reads cell C2. If C2's shown text matches a keyed value, a gray-and-yellow
' layout is written with no Protect call; otherwise a white-and-yellow layout is written and the
' sheet is protected with a password. Every sheet name, range address and password comes from
' StringDecoder.ReadString by numeric key, and every write sits between BeginUpdate and EndUpdate
' on the workbook.
Imports MySql.Data.MySqlClient
Imports System.Web
Imports WatiN.Core
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraRichEdit.API.Native
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.API.Native
Imports Microsoft.VisualBasic
Imports DevExpress.XtraSpreadsheet.Utils
Imports Express.CustomExpressFunctions
Imports DevExpress.XtraEditors
Imports DevExpress.Office.History
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Web.HttpUtility
Imports Microsoft.Office.Interop
Imports System.Drawing
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Takes no arguments and returns nothing; it reads AppStartup fields and the control, and its
    ''' results show only as changes to the worksheet and to the two shared AppStartup fields. If
    ''' DownloadUrl matches none of the four keys, or the active sheet has the wrong name, nothing
    ''' changes, not even those two fields.
    ''' </summary>
    Private Sub ApplySheetProtectionMode()

        ' Records whether BeginUpdate has run, so the Catch block knows whether an EndUpdate is
        ' owed. It is set right after each BeginUpdate and never cleared, so it stays True after
        ' the normal EndUpdate too.
        Dim updateBegun As Boolean = False
        ' An exception from the lookups, range writes or protection calls ends up in the Catch
        ' below. It is neither rethrown nor reported, so a caller can't tell a pass that failed
        ' part way from one that made every change.
        Try

            ' DownloadUrl is compared as a plain string against four keyed values in turn, and
            ' only the first match runs. The four branch bodies are the same except that the last
            ' one tests and opens the sheet at key 32446 instead of 31610.
            If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
                ' The name test reads the active sheet of whatever workbook
                ' AppStartup.SourceWorkbook held on entry, before the next line replaces it. So
                ' the workbook left in that field by earlier code decides whether this branch
                ' runs.
                If AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(31610) Then
                    ' From here on the shared AppStartup.SourceWorkbook is the control's live
                    ' document, so BeginUpdate, both EndUpdate calls and the Catch all act on the
                    ' workbook the user sees. Other code that reads this field later sees the
                    ' control's document as well.
                    AppStartup.SourceWorkbook = SpreadsheetControl1.Document
                    ' Looks the sheet up by name in the control's document, using the same key the
                    ' active-sheet test used. If this lookup or the C2 read below fails, control
                    ' goes to the Catch while no update has begun yet.
                    AppStartup.DataSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(31610))
                    ' Cells(1, 2) takes zero-based row and column indexes, so this reads cell C2.
                    ' DisplayText is the formatted text as shown, so a cell whose value formats
                    ' differently won't match. A match selects the gray layout and anything else
                    ' selects the white one.
                    If AppStartup.DataSheet.Cells(1, 2).DisplayText = StringDecoder.ReadString(62722) Then
                        ' BeginUpdate and EndUpdate bracket the range changes so the control
                        ' applies them as one batch. Each BeginUpdate here pairs with the
                        ' EndUpdate at the end of its own branch, or with the one in the Catch
                        ' block when a call between them fails.
                        AppStartup.SourceWorkbook.BeginUpdate()
                        updateBegun = True
                        ' Unprotect is tried only when the sheet is already protected. It gets
                        ' password key 31643, the same key that the white layout's Protect call
                        ' uses.
                        If AppStartup.DataSheet.IsProtected Then
                            Dim unprotected As Boolean = AppStartup.DataSheet.Unprotect(StringDecoder.ReadString(31643))
                        End If
                        ' Gray layout: keys 91098, 91152, 91182 and 91197 become locked and gray,
                        ' 91109 becomes unlocked but gray, and 91124, 91139 and 91167 become
                        ' unlocked and yellow. Each pair of lines fetches a new Range for the same
                        ' address, and Locked and FillColor are independent of each other.
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91098)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91098)).FillColor = Color.Gray
                        ' Key 91109 is left unlocked here but shares the gray fill of the locked
                        ' ranges, so in this layout colour alone doesn't show which cells can be
                        ' edited.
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
                        ' Key 91212 isn't written in the gray layout, so it keeps whatever lock
                        ' and fill it had before, including values left by an earlier white pass.
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91197)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91197)).FillColor = Color.Gray
                        ' This branch ends without calling Protect. If the sheet was protected on
                        ' entry and Unprotect succeeded, it stays unprotected, and the Locked
                        ' flags set above have no effect until something else protects the sheet.
                        AppStartup.SourceWorkbook.EndUpdate()
                    Else
                        ' White layout: it opens with its own BeginUpdate and flag setting, like
                        ' the gray one, but writes one more range and ends by protecting the
                        ' sheet.
                        AppStartup.SourceWorkbook.BeginUpdate()
                        updateBegun = True
                        If AppStartup.DataSheet.IsProtected Then
                            Dim unprotected As Boolean = AppStartup.DataSheet.Unprotect(StringDecoder.ReadString(31643))
                        End If
                        ' Each keyed range is first set to locked and white, and then 91124, 91109
                        ' and 91167 are made unlocked and yellow. Key 91212, which the gray layout
                        ' doesn't touch, is also reset to locked and white.
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91098)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91098)).FillColor = Color.White
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91109)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91109)).FillColor = Color.White
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91124)).Protection.Locked = False
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91124)).FillColor = Color.Yellow
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91139)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91139)).FillColor = Color.White
                        ' Key 91109 was set locked and white a few lines above. This later pair
                        ' overrides that, so it ends unlocked and yellow; removing this pair, or
                        ' moving it above the first one, would leave it locked.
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
                        ' Key 91167 gets the same override: it was set locked and white earlier
                        ' but ends unlocked and yellow because this pair runs later. Of the ranges
                        ' written here, 91109, 91124 and 91167 end up editable.
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91167)).Protection.Locked = False
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91167)).FillColor = Color.Yellow
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91212)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91212)).FillColor = Color.White
                        ' Protects the sheet again with the same password key used by Unprotect.
                        ' The permissions argument is the integer 3 cast to
                        ' WorksheetProtectionPermissions, so changing it changes which actions
                        ' stay allowed on the protected sheet. Among the ranges set above, only
                        ' the three yellow ones can be edited once it is protected.
                        AppStartup.DataSheet.Protect(StringDecoder.ReadString(31643), CType(3, WorksheetProtectionPermissions))
                        ' EndUpdate comes after Protect, so the protection change is part of the
                        ' same batch as the range writes. If Protect throws, the Catch closes the
                        ' update instead.
                        AppStartup.SourceWorkbook.EndUpdate()
                    End If
                End If
            ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29164) Then
                ' As in the first branch, this name test reads the workbook held on entry, before
                ' the field is repointed at the control's document.
                If AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(31610) Then
                    AppStartup.SourceWorkbook = SpreadsheetControl1.Document
                    AppStartup.DataSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(31610))
                    ' The shown text of C2 chooses between the gray layout and the white one,
                    ' exactly as before.
                    If AppStartup.DataSheet.Cells(1, 2).DisplayText = StringDecoder.ReadString(62722) Then
                        AppStartup.SourceWorkbook.BeginUpdate()
                        updateBegun = True
                        If AppStartup.DataSheet.IsProtected Then
                            Dim unprotected As Boolean = AppStartup.DataSheet.Unprotect(StringDecoder.ReadString(31643))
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
                        ' The gray layout ends here without a Protect call, as in the first
                        ' branch.
                        AppStartup.SourceWorkbook.EndUpdate()
                    Else
                        AppStartup.SourceWorkbook.BeginUpdate()
                        updateBegun = True
                        If AppStartup.DataSheet.IsProtected Then
                            ' Uses the same password key as the Protect call at the end of this
                            ' branch.
                            AppStartup.DataSheet.Unprotect(StringDecoder.ReadString(31643))
                        End If
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91098)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91098)).FillColor = Color.White
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91109)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91109)).FillColor = Color.White
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91124)).Protection.Locked = False
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91124)).FillColor = Color.Yellow
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91139)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91139)).FillColor = Color.White
                        ' As in the first branch, this second write to 91109 replaces the earlier
                        ' locked, white setting, so the range ends editable and yellow.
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
                        ' This final pair for 91167 likewise overrides the earlier locked, white
                        ' setting.
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91167)).Protection.Locked = False
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91167)).FillColor = Color.Yellow
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91212)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91212)).FillColor = Color.White
                        ' Protects with the same password key and the same permission value as the
                        ' white layout in the first branch.
                        AppStartup.DataSheet.Protect(StringDecoder.ReadString(31643), CType(3, WorksheetProtectionPermissions))
                        AppStartup.SourceWorkbook.EndUpdate()
                    End If
                End If
            ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
                If AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(31610) Then
                    AppStartup.SourceWorkbook = SpreadsheetControl1.Document
                    AppStartup.DataSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(31610))
                    ' Same C2 display-text test; a match gives the gray layout with no protection,
                    ' anything else gives the white, protected one.
                    If AppStartup.DataSheet.Cells(1, 2).DisplayText = StringDecoder.ReadString(62722) Then
                        AppStartup.SourceWorkbook.BeginUpdate()
                        updateBegun = True
                        If AppStartup.DataSheet.IsProtected Then
                            Dim unprotected As Boolean = AppStartup.DataSheet.Unprotect(StringDecoder.ReadString(31643))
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
                        ' Like the gray layouts before it, this one leaves the sheet unprotected
                        ' if it had been unprotected above.
                        AppStartup.SourceWorkbook.EndUpdate()
                    Else
                        AppStartup.SourceWorkbook.BeginUpdate()
                        updateBegun = True
                        If AppStartup.DataSheet.IsProtected Then
                            Dim unprotected As Boolean = AppStartup.DataSheet.Unprotect(StringDecoder.ReadString(31643))
                        End If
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
                        ' Protects the sheet with password key 31643 and permission value 3,
                        ' matching the other white layouts.
                        AppStartup.DataSheet.Protect(StringDecoder.ReadString(31643), CType(3, WorksheetProtectionPermissions))
                        AppStartup.SourceWorkbook.EndUpdate()
                    End If
                End If
            ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
                ' As in the other branches, this name test reads the workbook held in
                ' AppStartup.SourceWorkbook before it is replaced below.
                If AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(32446) Then
                    AppStartup.SourceWorkbook = SpreadsheetControl1.Document
                    AppStartup.DataSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(32446))
                    ' Applies the same C2 test and the same keyed range addresses as the other
                    ' branches, but to this other sheet.
                    If AppStartup.DataSheet.Cells(1, 2).DisplayText = StringDecoder.ReadString(62722) Then
                        AppStartup.SourceWorkbook.BeginUpdate()
                        updateBegun = True
                        If AppStartup.DataSheet.IsProtected Then
                            Dim unprotected As Boolean = AppStartup.DataSheet.Unprotect(StringDecoder.ReadString(31643))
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
                        ' The gray layout on this sheet also ends without protecting it.
                        AppStartup.SourceWorkbook.EndUpdate()
                    Else
                        AppStartup.SourceWorkbook.BeginUpdate()
                        updateBegun = True
                        If AppStartup.DataSheet.IsProtected Then
                            Dim unprotected As Boolean = AppStartup.DataSheet.Unprotect(StringDecoder.ReadString(31643))
                        End If
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91098)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91098)).FillColor = Color.White
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91109)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91109)).FillColor = Color.White
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91124)).Protection.Locked = False
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91124)).FillColor = Color.Yellow
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91139)).Protection.Locked = True
                        AppStartup.DataSheet.Range(StringDecoder.ReadString(91139)).FillColor = Color.White
                        ' This second write to 91109 decides its final state here too: unlocked
                        ' and yellow.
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
                        ' The white layout on this sheet is protected with password key 31643, the
                        ' same password the 31610 sheet gets.
                        AppStartup.DataSheet.Protect(StringDecoder.ReadString(31643), CType(3, WorksheetProtectionPermissions))
                        AppStartup.SourceWorkbook.EndUpdate()
                    End If
                End If
            End If

        Catch ex As Exception
            ' Closes the batch only if BeginUpdate ran, so a failure in the name test, the
            ' workbook swap, the sheet lookup or the C2 read never calls EndUpdate without a
            ' matching BeginUpdate. The exception itself is dropped, and the sheet keeps whatever
            ' range writes finished before the failure, possibly while still unprotected if
            ' Unprotect had already run.
            If updateBegun Then AppStartup.SourceWorkbook.EndUpdate()

        End Try

    End Sub

End Class
