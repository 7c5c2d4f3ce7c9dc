' Checks single cells of the shared summary sheet held on AppStartup, chosen by row and column,
' and either empties them or paints them red. Which columns serve as reference depends on
' AppStartup.DownloadUrl, so each routine branches on that value first. Every routine reads the
' displayed text of cells and turns amounts into numbers through TextHelper.ParseAmount. The three
' routines do not call one another, and HighlightLongText leaves its uppercased text in the form
' field _cellText.
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient
Imports DevExpress.XtraSplashScreen
Imports Microsoft.Office.Interop
Imports WatiN.Core
Imports System.Web.HttpUtility
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Empties the cell at RowNo, ColNo only when the row's reference amount is positive and its
    ''' counterpart amount is zero or less. The cell is also left alone if it is empty or holds the
    ''' text returned by StringDecoder.ReadString(21330).
    ''' </summary>
    Private Sub ClearInvalidEntries(ByVal RowNo As Double, ByVal ColNo As Double)

        If AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
            If TextHelper.ParseAmount(AppStartup.SummarySheet.Cells(RowNo, 6).DisplayText) > 0 Then
                If TextHelper.ParseAmount(AppStartup.SummarySheet.Cells(RowNo, 14).DisplayText) <= 0 Then
                    If TextHelper.ToText(AppStartup.SummarySheet.Cells(RowNo, ColNo).DisplayText) <> StringDecoder.ReadString(21330) Then
                        ' Already empty cells are skipped, so SetValue runs only when it changes
                        ' something.
                        If TextHelper.ToText(AppStartup.SummarySheet.Cells(RowNo, ColNo).DisplayText) <> "" Then
                            AppStartup.SummarySheet.Cells(RowNo, ColNo).SetValue("")
                        End If
                    End If
                End If
            End If
        Else
            ' Any other mode reads columns 5 and 13 instead. It also requires column 14 to be
            ' blank after trimming.
            If TextHelper.ParseAmount(AppStartup.SummarySheet.Cells(RowNo, 5).DisplayText) > 0 Then
                If TextHelper.ParseAmount(AppStartup.SummarySheet.Cells(RowNo, 13).DisplayText) <= 0 Then
                    If Trim(AppStartup.SummarySheet.Cells(RowNo, 14).DisplayText.ToString) = "" Then
                        If TextHelper.ToText(AppStartup.SummarySheet.Cells(RowNo, ColNo).DisplayText) <> StringDecoder.ReadString(21330) Then
                            If TextHelper.ToText(AppStartup.SummarySheet.Cells(RowNo, ColNo).DisplayText) <> "" Then
                                AppStartup.SummarySheet.Cells(RowNo, ColNo).SetValue("")
                            End If
                        End If
                    End If
                End If
            End If
        End If


    End Sub
    Private Sub HighlightLongText(ByVal RowNo As Double, ByVal ColNo As Double)
        _cellText = UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(RowNo, ColNo).DisplayText))
        ' Uppercasing does not change the length, so the test is simply more than seven
        ' characters. The fill is only set to red here and is never reset.
        If Len(_cellText) > 7 Then
            AppStartup.SummarySheet.Cells(RowNo, ColNo).FillColor = Color.Red
        End If
    End Sub
    Private Sub ColorCellsByValue(ByVal RowNo As Double, ByVal ColNo As Double)
        ' Any runtime error moves execution on to the following statement instead of leaving the
        ' method.
        On Error Resume Next
        ' A YellowGreen fill is reset to white first, so the checks below start from a plain cell.
        ' Other fill colors are kept as they are.
        If AppStartup.SummarySheet.Cells(RowNo, ColNo).FillColor.ToKnownColor.ToString.ToUpper = "YELLOWGREEN" Then
            AppStartup.SummarySheet.Cells(RowNo, ColNo).FillColor = Color.White
        End If

        If AppStartup.DownloadUrl = "SALARY" Then

            ' Any difference from column 10 marks the cell red, and equal amounts leave the fill
            ' untouched. For example, 100 against 95 turns red, but 95 against 95 does not.
            If TextHelper.ParseAmount(AppStartup.SummarySheet.Cells(RowNo, ColNo).DisplayText) > TextHelper.ParseAmount(AppStartup.SummarySheet.Cells(RowNo, 10).DisplayText) Then
                AppStartup.SummarySheet.Cells(RowNo, ColNo).FillColor = Color.Red
            ElseIf TextHelper.ParseAmount(AppStartup.SummarySheet.Cells(RowNo, ColNo).DisplayText) < TextHelper.ParseAmount(AppStartup.SummarySheet.Cells(RowNo, 10).DisplayText) Then
                AppStartup.SummarySheet.Cells(RowNo, ColNo).FillColor = Color.Red
            End If
        ElseIf AppStartup.DownloadUrl = "NON-SALARY" Then

            ' The target cell's own value is not read here. Column 6 is compared with column 14,
            ' and only the target cell's color changes.
            If TextHelper.ParseAmount(AppStartup.SummarySheet.Cells(RowNo, 6).DisplayText) > TextHelper.ParseAmount(AppStartup.SummarySheet.Cells(RowNo, 14).DisplayText) Then
                AppStartup.SummarySheet.Cells(RowNo, ColNo).FillColor = Color.Red
            ElseIf TextHelper.ParseAmount(AppStartup.SummarySheet.Cells(RowNo, 6).DisplayText) < TextHelper.ParseAmount(AppStartup.SummarySheet.Cells(RowNo, 14).DisplayText) Then
                AppStartup.SummarySheet.Cells(RowNo, ColNo).FillColor = Color.Red
            End If
        Else
            ' Any other mode compares the cell with column 13 in the same way.
            If TextHelper.ParseAmount(AppStartup.SummarySheet.Cells(RowNo, ColNo).DisplayText) > TextHelper.ParseAmount(AppStartup.SummarySheet.Cells(RowNo, 13).DisplayText) Then
                AppStartup.SummarySheet.Cells(RowNo, ColNo).FillColor = Color.Red
            ElseIf TextHelper.ParseAmount(AppStartup.SummarySheet.Cells(RowNo, ColNo).DisplayText) < TextHelper.ParseAmount(AppStartup.SummarySheet.Cells(RowNo, 13).DisplayText) Then
                AppStartup.SummarySheet.Cells(RowNo, ColNo).FillColor = Color.Red
            End If
        End If
    End Sub

End Class
