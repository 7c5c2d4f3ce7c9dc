' Helpers that read cells of the shared AppStartup sheets and tidy place-name text.
' CalculateSubstractNew subtracts chosen archive-sheet columns of one row from another, with the
' set of columns depending on AppStartup.VersionText, and xplaceName rewrites "Dt." to "St." and
' collapses repeated spaces.
Imports DevExpress.Spreadsheet
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient
Imports MySql.Data.Types
Imports System.Object
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Microsoft.VisualBasic.FileIO
Imports ExtExpress.MGlobal
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    'Calculate Substracting
    Public Function CalculateSubstractNew(ByVal r As Double, ByVal c As Double, ByVal Columns As String) As Double
        ' Any failure skips only its statement, so if Columns has too few entries, the subtotal
        ' line is skipped and the subtotal stays 0.
        On Error Resume Next
        Dim rStrSubTotal, rStrSubTotal2 As Double
        Dim arr = Split(Columns, "|")

        ' Example: Columns "A|B|C|D" with values 100, 10, 20 and 5 gives 100-35=65 from 2018 on,
        ' but 100-30=70 before.
        If (AppStartup.VersionText >= 2018) Then
            rStrSubTotal = Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(r, arr(1)).DisplayText)) + Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(r, arr(2)).DisplayText)) + Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(r, arr(3)).DisplayText))
        Else
            rStrSubTotal = Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(r, arr(1)).DisplayText)) + Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(r, arr(2)).DisplayText))
        End If

        rStrSubTotal2 = Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(r, arr(0)).DisplayText)) - Val(rStrSubTotal)

        CalculateSubstractNew = rStrSubTotal2

    End Function
    Private Sub CheckDateInRange(ByVal r As Double, ByVal c As Double)
        Try
            Dim startDate As Date = CDate("04/01/" & AppStartup.VersionText)
            ' The sum is taken before concatenating, so the window runs from April 1 of
            ' VersionText to March 31 of the next year.
            Dim endDate As Date = CDate("03/31/" & AppStartup.VersionText + 1)
            ' Cell text that cannot be read as a date throws and is swallowed by the Catch.
            Dim strDate As Date = CDate(TextHelper.ToText(AppStartup.SummarySheet.Cells(r, c).DisplayText))
            If IsDate(strDate) Then
                If strDate >= startDate And strDate <= endDate Then
                Else

                End If

            Else

            End If
        Catch ex As Exception

        End Try
    End Sub
    Public Function xplaceName(ByVal sValue As String) As String
        On Error Resume Next
        Dim a1
        Dim i As Double
        Dim FileStr As String

        If InStr(1, sValue, "Dt.") > 0 Then
            a1 = Split(Replace(sValue, "Dt.", "St."), " ")
        Else
            a1 = Split(sValue, " ")
        End If

        ' Empty pieces from doubled spaces are skipped, so "Pune Dt.  MH" becomes "Pune St. MH"; a
        ' trailing space keeps one trailing space.
        For i = 0 To UBound(a1)
            If i = UBound(a1) And Len(Trim(a1(i))) <> 0 Then
                FileStr = FileStr & a1(i)
            ElseIf Len(Trim(a1(i))) <> 0 Then
                FileStr = FileStr & (a1(i) & " ")
            End If
        Next
        xplaceName = FileStr
    End Function
    Public Sub CheckBlank(ByVal r As Double, ByVal c As Double)

    End Sub
End Class
