' Validates and fills in single cells of the report sheet held by AppHelper.ExcelWorkbook,
' addressed by zero-based row and column indexes. Each check reads a cell's text or value. On
' failure it paints the cell red and adds an entry through AddErrorListItem, passing the one-based
' row number, the cell's content, a message from AppHelper.StringResources and the cell's A1
' reference. Some rules depend on AppHelper.ExcelWorkbook.ReportType, which must be set before
' these routines run. WriteRowTotal is the one routine here that computes a value instead of
' checking one.
Imports System.Data.OleDb




Imports WatiN.Core
Imports BrasatiaPostActivity
Imports System.Math

Imports System.Data.SqlClient

Imports DevExpress.Spreadsheet
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Imports DevExpress.XtraSpreadsheet
Imports MySql.Data.MySqlClient

Imports DevExpress.XtraEditors.Repository

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Flags a cell whose trimmed display text is longer than seven characters. For example,
    ''' "ABCD1234" (eight characters) is marked, while "ABC1234" passes. Shorter or empty text
    ''' leaves the cell untouched.
    ''' </summary>
    Private Sub HighlightCellIfLong(ByVal r As Double, ByVal c As Double)
        If Len(Trim(AppHelper.ExcelWorkbook.ReportSheet.Cells(r, c).DisplayText.ToString)) > 7 Then
            AppHelper.ExcelWorkbook.ReportSheet.Cells(r, c).FillColor = Color.Red
            ' The row argument is r + 1 because the sheet's Cells indexes are zero-based, so r = 4
            ' is reported as row 5.
            Call AddErrorListItem(AppHelper.StringResources.ReadString(29510), _
                        CInt(r + 1), _
                        AppHelper.ExcelWorkbook.ReportSheet.Cells(r, c).DisplayText.ToString, _
                        AppHelper.StringResources.ReadString(65268), _
                        AppHelper.ExcelWorkbook.ReportSheet.Cells(r, c).GetReferenceA1().ToString, _
                        AppHelper.StringResources.ReadString(21330))
        End If
    End Sub

    ''' <summary>
    ''' Writes into cell (r, c) the sum of six cells from the same row. Val reads the leading number
    ''' of each display text and treats text without one as 0, so "12abc" counts as 12 and a blank
    ''' counts as 0.
    ''' </summary>
    Private Sub WriteRowTotal(ByVal r As Double, ByVal c As Double)
        ' For this report type the columns summed are indexes 1 to 6 and the total is stored as a
        ' number. Exit Sub keeps the second formula from overwriting it.
        If AppHelper.ExcelWorkbook.ReportType = AppHelper.StringResources.ReadString(18055) Then
            AppHelper.ExcelWorkbook.ReportSheet.Cells(r, c).SetValue(Val(AppHelper.ExcelWorkbook.ReportSheet.Cells(r, 1).DisplayText.ToString) + _
                        Val(AppHelper.ExcelWorkbook.ReportSheet.Cells(r, 2).DisplayText.ToString) + _
                        Val(AppHelper.ExcelWorkbook.ReportSheet.Cells(r, 3).DisplayText.ToString) + _
                        Val(AppHelper.ExcelWorkbook.ReportSheet.Cells(r, 4).DisplayText.ToString) + _
                        Val(AppHelper.ExcelWorkbook.ReportSheet.Cells(r, 5).DisplayText.ToString) + _
                        Val(AppHelper.ExcelWorkbook.ReportSheet.Cells(r, 6).DisplayText.ToString))
            Exit Sub
        End If
        ' Otherwise the columns summed are indexes 2 to 7, and CStr stores the total as text. For
        ' example, 100 + 250.5 + 0 is written as "350.5".
        AppHelper.ExcelWorkbook.ReportSheet.Cells(r, c).SetValue(CStr(Val(AppHelper.ExcelWorkbook.ReportSheet.Cells(r, 2).DisplayText.ToString) + _
                    Val(AppHelper.ExcelWorkbook.ReportSheet.Cells(r, 3).DisplayText.ToString) + _
                    Val(AppHelper.ExcelWorkbook.ReportSheet.Cells(r, 4).DisplayText.ToString) + _
                    Val(AppHelper.ExcelWorkbook.ReportSheet.Cells(r, 5).DisplayText.ToString) + _
                    Val(AppHelper.ExcelWorkbook.ReportSheet.Cells(r, 6).DisplayText.ToString) + _
                    Val(AppHelper.ExcelWorkbook.ReportSheet.Cells(r, 7).DisplayText.ToString)))
    End Sub

    ''' <summary>
    ''' Requires an amount cell to hold numeric text. A blank cell and text that IsNumeric rejects
    ''' are both marked red and reported with the same message.
    ''' </summary>
    Sub CheckAmountroundoff(r As Double, c As Double)
        ' Any runtime error skips to the next statement, so a failing cell access does not end the
        ' method early and the remaining steps still run.
        On Error Resume Next
        Dim RroundoffData As Boolean

        ' Runs before the cell is read, so the checks below see whatever this call leaves in the
        ' cell.
        ifValueIsZeroChallan(r, c)

        _cellText = Trim(AppHelper.ExcelWorkbook.ReportSheet.Cells(r, c).DisplayText.ToString)
        Dim rawText As String = Trim(AppHelper.ExcelWorkbook.ReportSheet.Cells(r, c).DisplayText.ToString)

        ' _cellText is a field of the form, so the leading number of the text stays there after
        ' this method returns. For "12a" it holds 12 even though the cell is flagged.
        _cellText = Val(_cellText)


        If (Len(rawText)) > 0 Then
            _cellText = Val(_cellText)
            If (Len(_cellText)) = 0 Then

                _cellText = 0

            End If
            ' The test uses rawText rather than _cellText, because Val has already dropped any
            ' non-numeric tail.
            If IsNumeric(rawText) = False Then
                AppHelper.ExcelWorkbook.ReportSheet.Cells(r, c).FillColor = Color.Red
                Call AddErrorListItem(AppHelper.StringResources.ReadString(29510), _
                            CInt(r + 1), _
                            AppHelper.ExcelWorkbook.ReportSheet.Cells(r, c).DisplayText.ToString, _
                            AppHelper.StringResources.ReadString(65299), _
                            AppHelper.ExcelWorkbook.ReportSheet.Cells(r, c).GetReferenceA1().ToString, _
                            AppHelper.StringResources.ReadString(21330))

            End If

        Else
            ' A blank or space-only cell ends up here, since Trim reduces it to length 0.
            AppHelper.ExcelWorkbook.ReportSheet.Cells(r, c).FillColor = Color.Red
            Call AddErrorListItem(AppHelper.StringResources.ReadString(29510), _
                        CInt(r + 1), _
                        AppHelper.ExcelWorkbook.ReportSheet.Cells(r, c).DisplayText.ToString, _
                        AppHelper.StringResources.ReadString(65299), _
                        AppHelper.ExcelWorkbook.ReportSheet.Cells(r, c).GetReferenceA1().ToString, _
                        AppHelper.StringResources.ReadString(21330))

        End If

    End Sub

    ''' <summary>
    ''' Checks a code cell against the codes allowed for the current report type. Exceptions are
    ''' caught and ignored, so a failure leaves the cell unmarked and unreported.
    ''' </summary>
    Private Sub ValidateCellCode(ByVal r As Double, ByVal c As Double)

        Try
            Dim strdata As String
            ' Uses the cell's Value rather than its display text, trimmed and upper-cased so that
            ' " abc " is compared as "ABC". The error entries below also pass Value, not
            ' DisplayText.
            strdata = UCase(Trim(AppHelper.ExcelWorkbook.ReportSheet.Cells(r, c).Value.ToString))

            If AppHelper.ExcelWorkbook.ReportType = "Proceed26Q" Then
                ' Seventeen codes from the string resources are accepted for this report type; any
                ' other value is marked red.
                If Not (strdata = AppHelper.StringResources.ReadString(1381) Or _
                    strdata = AppHelper.StringResources.ReadString(34745) Or _
                        strdata = AppHelper.StringResources.ReadString(34752) Or _
                        strdata = AppHelper.StringResources.ReadString(1233) Or _
                        strdata = AppHelper.StringResources.ReadString(1249) Or _
                          strdata = AppHelper.StringResources.ReadString(1265) Or _
                       strdata = AppHelper.StringResources.ReadString(1283) Or _
                       strdata = AppHelper.StringResources.ReadString(1299) Or _
                        strdata = AppHelper.StringResources.ReadString(1315) Or _
                       strdata = AppHelper.StringResources.ReadString(1333) Or _
                        strdata = AppHelper.StringResources.ReadString(1349) Or _
                        strdata = AppHelper.StringResources.ReadString(1365) Or _
                        strdata = AppHelper.StringResources.ReadString(1397) Or _
                        strdata = AppHelper.StringResources.ReadString(52453) Or _
                          strdata = AppHelper.StringResources.ReadString(34759) Or _
                       strdata = AppHelper.StringResources.ReadString(34770) Or _
                       strdata = AppHelper.StringResources.ReadString(1413) _
                        And strdata <> "") Then

                    AppHelper.ExcelWorkbook.ReportSheet.Cells(r, c).FillColor = Color.Red
                    Call AddErrorListItem(AppHelper.StringResources.ReadString(29510), _
                          CInt(r + 1), _
                          AppHelper.ExcelWorkbook.ReportSheet.Cells(r, c).Value.ToString, _
                          AppHelper.StringResources.ReadString(52041), _
                          AppHelper.ExcelWorkbook.ReportSheet.Cells(r, c).GetReferenceA1().ToString, _
                          AppHelper.StringResources.ReadString(21330))

                End If
            ElseIf AppHelper.ExcelWorkbook.ReportType = "Proceed27Q" Then
                ' For this report type only six codes are accepted; anything else, a blank
                ' included, is reported.
                If Not (strdata = AppHelper.StringResources.ReadString(52416) Or _
                    strdata = AppHelper.StringResources.ReadString(42386) Or _
                        strdata = AppHelper.StringResources.ReadString(65352) Or _
                        strdata = AppHelper.StringResources.ReadString(52387) Or _
                        strdata = AppHelper.StringResources.ReadString(52396) Or _
                          strdata = AppHelper.StringResources.ReadString(35306)) Then


                    AppHelper.ExcelWorkbook.ReportSheet.Cells(r, c).FillColor = Color.Red
                    Call AddErrorListItem(AppHelper.StringResources.ReadString(29510), _
                          CInt(r + 1), _
                          AppHelper.ExcelWorkbook.ReportSheet.Cells(r, c).Value.ToString, _
                          AppHelper.StringResources.ReadString(52041), _
                          AppHelper.ExcelWorkbook.ReportSheet.Cells(r, c).GetReferenceA1().ToString, _
                          AppHelper.StringResources.ReadString(21330))

                End If


            ElseIf strdata <> AppHelper.StringResources.ReadString(30862) Then
                ' For every other report type exactly one code is expected. A blank cell is filled
                ' with that code instead of being reported.
                If strdata = "" Then
                    AppHelper.ExcelWorkbook.ReportSheet.Cells(r, c).SetValue(AppHelper.StringResources.ReadString(30862))

                Else
                    ' Any other non-blank value is marked red and reported with the same message
                    ' the two code lists use.
                    AppHelper.ExcelWorkbook.ReportSheet.Cells(r, c).FillColor = Color.Red
                    Call AddErrorListItem(AppHelper.StringResources.ReadString(29510), _
                          CInt(r + 1), _
                          AppHelper.ExcelWorkbook.ReportSheet.Cells(r, c).Value.ToString, _
                          AppHelper.StringResources.ReadString(52041), _
                          AppHelper.ExcelWorkbook.ReportSheet.Cells(r, c).GetReferenceA1().ToString, _
                          AppHelper.StringResources.ReadString(21330))

                End If
            End If


        Catch ex As Exception

        End Try

    End Sub

End Class
