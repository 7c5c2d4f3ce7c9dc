' Marks a data-sheet cell red when its text equals none of a fixed set of resource strings, and
' leaves it unchanged when it matches one. The cell is read from, and coloured on, the shared
' workbook's data sheet through the coordinates the caller passes.
Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Row and column arrive as Double and are converted with CInt, which rounds halves to the even
    ''' neighbour, so 3.5 becomes 4 and 2.5 becomes 2.
    ''' </summary>
    Private Sub HighlightMismatchedCell(ByVal selected_row As Double, ByVal selected_column As Double)

        ' The content is compared as text, so a numeric cell is matched through its string form.
        Dim cell_value = AppHelper.ExcelWorkbook.DataSheet.Cells(CInt(selected_row), CInt(selected_column)).Value.ToString
        ' Select Case tries each Case in order and reads resources only until one matches; every
        ' matching branch is empty, so a match leaves the cell's fill as it was.
        Select Case cell_value
            Case Is = AppHelper.StringResources.ReadString(1424)
            Case Is = AppHelper.StringResources.ReadString(1479)
            Case Is = AppHelper.StringResources.ReadString(1508)
            Case Is = AppHelper.StringResources.ReadString(1543)
            Case Is = AppHelper.StringResources.ReadString(1554)
            Case Is = AppHelper.StringResources.ReadString(1565)
            Case Is = AppHelper.StringResources.ReadString(1586)
            Case Is = AppHelper.StringResources.ReadString(1627)
            Case Is = AppHelper.StringResources.ReadString(1650)
            Case Is = AppHelper.StringResources.ReadString(1661)
            Case Is = AppHelper.StringResources.ReadString(1668)
            Case Is = AppHelper.StringResources.ReadString(1683)
            Case Is = AppHelper.StringResources.ReadString(1698)
            Case Is = AppHelper.StringResources.ReadString(1731)
            Case Is = AppHelper.StringResources.ReadString(1762)
            Case Is = AppHelper.StringResources.ReadString(1781)
            Case Is = AppHelper.StringResources.ReadString(1794)
            Case Is = AppHelper.StringResources.ReadString(1817)
            Case Is = AppHelper.StringResources.ReadString(1846)
            Case Is = AppHelper.StringResources.ReadString(1869)
            ' Either of these two resources counts as a match.
            Case Is = AppHelper.StringResources.ReadString(1882), Is = AppHelper.StringResources.ReadString(1901)
            Case Is = AppHelper.StringResources.ReadString(1916)
            Case Is = AppHelper.StringResources.ReadString(1933)
            Case Is = AppHelper.StringResources.ReadString(1946)
            Case Is = AppHelper.StringResources.ReadString(1969)
            Case Is = AppHelper.StringResources.ReadString(1982)
            Case Is = AppHelper.StringResources.ReadString(2001)
            Case Is = AppHelper.StringResources.ReadString(2014)
            Case Is = AppHelper.StringResources.ReadString(2033)
            Case Is = AppHelper.StringResources.ReadString(2048)
            Case Is = AppHelper.StringResources.ReadString(2075)
            Case Is = AppHelper.StringResources.ReadString(2098)
            Case Is = AppHelper.StringResources.ReadString(2123)
            Case Is = AppHelper.StringResources.ReadString(2146)
            Case Is = AppHelper.StringResources.ReadString(66717)
            Case Is = AppHelper.StringResources.ReadString(2165)

            ' Only text outside the whole list reaches here; this method never clears the fill, so
            ' a cell that later matches keeps any red set earlier.
            Case Else
                AppHelper.ExcelWorkbook.DataSheet.Cells(CInt(selected_row), CInt(selected_column)).FillColor = Drawing.Color.Red
        End Select
    End Sub


End Class
