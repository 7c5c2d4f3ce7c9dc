' Adds up or subtracts numeric cell values across chosen columns of one row of the control sheet,
' and marks a salary amount cell red when its value is invalid. Each routine reads a cell's
' display text, so values are taken as shown on the sheet.
Option Strict Off
Option Explicit On
Imports System.String
Imports DevExpress.Spreadsheet
Imports Activation


Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Function CalculateTotal194P(ByVal r As Double, ByVal c As Double, ByVal Columns As String) As Double
        On Error Resume Next
        Dim tmpItem As Double
        Dim i As Double
        Dim columnArr
        ' Columns lists column indexes joined by "^". For example "3^5^7" adds columns 3, 5 and 7
        ' of row r. Val turns blank or non-numeric text into 0, so such cells add nothing.
        columnArr = Microsoft.VisualBasic.Split(Columns, "^")
        tmpItem = 0

        For i = 0 To UBound(columnArr)
            tmpItem = tmpItem + Val(TextHelper.ToText(AppStartup.ControlSheet.Cells(r, columnArr(i)).DisplayText))
        Next i

        CalculateTotal194P = tmpItem
    End Function

    ''' <summary>
    ''' Marks the cell red when it is empty, not a number or negative; a valid value leaves its fill unchanged.
    ''' </summary>
    Sub CheckAmountSalary_194P(ByVal r As Double, ByVal c As Double)
        ' The cell text is stored in the class field _cellText, which any later use of that field
        ' will see.
        _cellText = TextHelper.ToText(AppStartup.ControlSheet.Cells(r, c).DisplayText)

        If (Len(_cellText) > 0) Then
            If IsNumeric(_cellText) = False Then
                AppStartup.ControlSheet.Cells(r, c).FillColor = Color.Red
                Exit Sub
            End If
            _cellText = Val(_cellText)

            If Val(_cellText) < 0 Then
                AppStartup.ControlSheet.Cells(r, c).FillColor = Color.Red
                Exit Sub
            End If
        Else
            AppStartup.ControlSheet.Cells(r, c).FillColor = Color.Red
        End If
    End Sub

    Function CalculateSubstract_194P(ByVal r As Double, ByVal c As Double, ByVal Columns As String) As Double
        On Error Resume Next
        Dim columnArr
        columnArr = Microsoft.VisualBasic.Split(Columns, "^")
        ' Only the first two listed columns are used. For example "4^2" gives column 4 minus
        ' column 2, and any further entries are ignored.
        CalculateSubstract_194P = Val(TextHelper.ToText(AppStartup.ControlSheet.Cells(r, columnArr(0)).DisplayText)) - Val(TextHelper.ToText(AppStartup.ControlSheet.Cells(r, columnArr(1)).DisplayText))
    End Function

End Class
