' Stands in for DevExpress.XtraSpreadsheet.SpreadsheetControl: a plain WinForms control that shows the
' active sheet of its workbook as a grid, lets the user pick and type into cells, and raises the
' control's events.
Imports DevExpress.Spreadsheet

Namespace DevExpress.XtraSpreadsheet
    Public Enum CellEditorEnterValueMode
        [Default]
    End Enum

    Public Enum SpreadsheetScrollbarVisibility
        Hidden
    End Enum

    ''' <summary>
    ''' In this stub Visibility is only stored: the control draws no scrollbars whatever the value,
    ''' whereas DevExpress shows or hides its real scrollbars from this setting.
    ''' </summary>
    Public Class ScrollbarOptions
        Public Property Visibility As SpreadsheetScrollbarVisibility
    End Class

    Public Class EncodingOptions
        Public Property Encoding As System.Text.Encoding
    End Class

    Public Class ImportOptions
        Public ReadOnly Property Csv As New EncodingOptions
        Public ReadOnly Property Txt As New EncodingOptions
    End Class

    Public Class SpreadsheetControlOptions
        Public Property Culture As System.Globalization.CultureInfo
        Public ReadOnly Property HorizontalScrollbar As New ScrollbarOptions
        Public ReadOnly Property VerticalScrollbar As New ScrollbarOptions
        Public ReadOnly Property Import As New ImportOptions
    End Class

    Public Class SpreadsheetCellEventArgs
        Inherits EventArgs
        Public ReadOnly Property Cell As Cell
        Public ReadOnly Property Value As CellValue

        Friend Sub New(cell As Cell)
            Me.Cell = cell
            Value = cell.Value
        End Sub

        Public ReadOnly Property RowIndex As Integer
            Get
                Return Cell.RowIndex
            End Get
        End Property
    End Class

    Public Class SpreadsheetCellCancelEventArgs
        Inherits System.ComponentModel.CancelEventArgs
        Public ReadOnly Property Cell As Cell

        Friend Sub New(cell As Cell)
            Me.Cell = cell
        End Sub

        Public ReadOnly Property RowIndex As Integer
            Get
                Return Cell.RowIndex
            End Get
        End Property
    End Class

    Public Class SpreadsheetControl
        Inherits Control
        Private WithEvents _book As Workbook
        ''' <summary>The text being typed into the active cell; Nothing when no cell is being edited.</summary>
        Private _edit As String
        Private Const HeadW As Integer = 40
        Private Const HeadH As Integer = 20
        Private Const RowH As Integer = 20
        Private Const TabH As Integer = 22

        Public Event CellValueChanged As EventHandler(Of SpreadsheetCellEventArgs)
        Public Event CellBeginEdit As EventHandler(Of SpreadsheetCellCancelEventArgs)
        Public Event ActiveSheetChanged As EventHandler(Of ActiveSheetChangedEventArgs)
        Public Event SelectionChanged As EventHandler
        Public Event DocumentLoaded As EventHandler

        Public Sub New()
            SetStyle(ControlStyles.Selectable Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint, True)
            BackColor = Color.White
            _book = New Workbook()
        End Sub

        Public ReadOnly Property Options As New SpreadsheetControlOptions

        Public ReadOnly Property Document As IWorkbook
            Get
                Return _book
            End Get
        End Property

        Public ReadOnly Property ActiveWorksheet As Worksheet
            Get
                Return _book.Active
            End Get
        End Property

        Public ReadOnly Property ActiveCell As Cell
            Get
                Dim s = ActiveWorksheet.SelectedCell
                Return ActiveWorksheet.Cells(s.TopRowIndex, s.LeftColumnIndex)
            End Get
        End Property

        Public WriteOnly Property SelectedCell As Range
            Set(value As Range)
                ActiveWorksheet.SelectedCell = value
            End Set
        End Property

        ''' <summary>
        ''' In this stub the list always holds exactly one range, the active sheet's selected cell,
        ''' unlike DevExpress, where GetSelectedRanges returns every range of a multiple selection.
        ''' </summary>
        Public Function GetSelectedRanges() As IList(Of Range)
            Return New List(Of Range) From {ActiveWorksheet.SelectedCell}
        End Function

        ''' <summary>The cells the grid shows now.</summary>
        Public ReadOnly Property VisibleRange As Range
            Get
                Dim rows = Lay(True).Select(Function(p) p.Key).DefaultIfEmpty()
                Dim cols = Lay(False).Select(Function(p) p.Key).DefaultIfEmpty()
                Return ActiveWorksheet.Range(ActiveWorksheet.Cells(rows.Min(), cols.Min()).GetReferenceA1() & ":" &
                    ActiveWorksheet.Cells(rows.Max(), cols.Max()).GetReferenceA1())
            End Get
        End Property

        ''' <summary>
        ''' In this stub the current workbook is always replaced at once, with no prompt about
        ''' unsaved changes, and the result is always True; in DevExpress, CreateNewDocument can
        ''' return False when a new document is not created.
        ''' </summary>
        Public Function CreateNewDocument() As Boolean
            _book = New Workbook()
            Invalidate()
            Return True
        End Function

        Public Sub BeginUpdate()
            _book.BeginUpdate()
        End Sub

        Public Sub EndUpdate()
            _book.EndUpdate()
        End Sub

        ''' <summary>Puts the typed text into the cell; False when no cell was being edited.</summary>
        Public Function CloseCellEditor(mode As CellEditorEnterValueMode) As Boolean
            ' The mode argument is ignored in this stub, and the stub's CellEditorEnterValueMode
            ' offers only Default, so text is always entered into the active cell alone;
            ' DevExpress uses the mode to choose how the value is entered, for example into all
            ' selected cells or as an array formula.
            If _edit Is Nothing Then Return False
            Dim text = _edit
            Dim c = ActiveCell
            _edit = Nothing
            Dim d As Double
            If text.StartsWith("=") Then
                c.Formula = text
            ElseIf Double.TryParse(text, d) Then
                c.SetValue(d)
            Else
                c.SetValue(text)
            End If
            RaiseEvent CellValueChanged(Me, New SpreadsheetCellEventArgs(c))
            Invalidate()
            Return True
        End Function

        Private Sub OnBookChanged(sender As Object, e As EventArgs) Handles _book.Changed
            Invalidate()
        End Sub

        Private Sub OnBookSelection(sender As Object, e As EventArgs) Handles _book.SelectionMoved
            RaiseEvent SelectionChanged(Me, EventArgs.Empty)
        End Sub

        Private Sub OnBookActiveChanged(sender As Object, e As EventArgs) Handles _book.ActiveChanged
            _edit = Nothing
            Invalidate()
            RaiseEvent ActiveSheetChanged(Me, New ActiveSheetChangedEventArgs())
        End Sub

        Private Sub OnBookLoaded(sender As Object, e As EventArgs) Handles _book.Loaded
            _edit = Nothing
            Invalidate()
            RaiseEvent DocumentLoaded(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Visible rows (or columns): index and pixel start, frozen ones first, hidden ones left out.</summary>
        Private Function Lay(rows As Boolean) As List(Of KeyValuePair(Of Integer, Integer))
            Dim s = ActiveWorksheet
            Dim ws = s.XL
            Dim list As New List(Of KeyValuePair(Of Integer, Integer))
            Dim frozen = If(rows, ws.SheetView.SplitRow, ws.SheetView.SplitColumn)
            Dim pos = If(rows, HeadH, HeadW)
            Dim limit = If(rows, Height - TabH, Width)
            Dim i = 0
            While pos < limit AndAlso i < If(rows, 1048576, 16384)
                If i = frozen Then i = Math.Max(i, If(rows, s.ScrollRow, s.ScrollColumn))
                Dim size = If(rows, If(ws.Row(i + 1).IsHidden, 0, RowH), If(ws.Column(i + 1).IsHidden, 0, CInt(Math.Max(ws.Column(i + 1).Width, 2) * 7)))
                If size > 0 Then
                    list.Add(New KeyValuePair(Of Integer, Integer)(i, pos))
                    pos += size
                End If
                i += 1
            End While
            Return list
        End Function

        Private Shared Function ColumnName(c As Integer) As String
            Dim s = ""
            c += 1
            While c > 0
                s = Chr(65 + (c - 1) Mod 26) & s
                c = (c - 1) \ 26
            End While
            Return s
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g = e.Graphics
            Dim s = ActiveWorksheet
            If s Is Nothing Then Return
            Dim rows = Lay(True)
            Dim cols = Lay(False)
            Dim sel = s.SelectedCell
            Using grid As New Pen(Color.LightGray)
                Using head As New SolidBrush(Color.FromArgb(235, 235, 235))
                    Using f As New StringFormat With {.Trimming = StringTrimming.None, .FormatFlags = StringFormatFlags.NoWrap}
                        g.FillRectangle(head, 0, 0, Width, HeadH)
                        g.FillRectangle(head, 0, 0, HeadW, Height)
                        For ci = 0 To cols.Count - 1
                            Dim x = cols(ci).Value
                            Dim w = If(ci + 1 < cols.Count, cols(ci + 1).Value, Width) - x
                            g.DrawString(ColumnName(cols(ci).Key), Font, Brushes.Black, x + 3, 3)
                            g.DrawLine(grid, x, 0, x, Height - TabH)
                        Next
                        For ri = 0 To rows.Count - 1
                            Dim y = rows(ri).Value
                            g.DrawString(CStr(rows(ri).Key + 1), Font, Brushes.Black, 3, y + 3)
                            g.DrawLine(grid, 0, y, Width, y)
                            For ci = 0 To cols.Count - 1
                                Dim x = cols(ci).Value
                                Dim w = If(ci + 1 < cols.Count, cols(ci + 1).Value, Width) - x
                                Dim c = s.Cells(rows(ri).Key, cols(ci).Key)
                                Dim rect As New Rectangle(x, y, w, RowH)
                                Dim fill = c.FillColor
                                If Not fill.IsEmpty Then
                                    Using b As New SolidBrush(fill)
                                        g.FillRectangle(b, x + 1, y + 1, w - 1, RowH - 1)
                                    End Using
                                End If
                                Dim editing = _edit IsNot Nothing AndAlso c.RowIndex = sel.TopRowIndex AndAlso c.ColumnIndex = sel.LeftColumnIndex
                                Dim text = If(editing, _edit, c.DisplayText)
                                If text <> "" Then
                                    Dim fc = Color.Black
                                    Try
                                        If c.XLCell.Style.Font.FontColor.ColorType = ClosedXML.Excel.XLColorType.Color Then fc = c.XLCell.Style.Font.FontColor.Color
                                    Catch ex As Exception
                                    End Try
                                    Using b As New SolidBrush(fc)
                                        g.DrawString(text, Font, b, New RectangleF(x + 2, y + 3, w - 3, RowH - 3), f)
                                    End Using
                                End If
                                If sel.IsIntersecting(c) Then g.DrawRectangle(If(editing, Pens.Blue, Pens.DarkGreen), x, y, w, RowH)
                            Next
                        Next
                    End Using
                End Using
            End Using
            ' Sheet tabs along the bottom.
            Dim tx = 2
            g.FillRectangle(SystemBrushes.Control, 0, Height - TabH, Width, TabH)
            For Each sh In _book.Sheets1
                If sh.XL.Visibility <> ClosedXML.Excel.XLWorksheetVisibility.Visible Then Continue For
                Dim w = CInt(g.MeasureString(sh.Name, Font).Width) + 12
                g.FillRectangle(If(sh Is s, Brushes.White, SystemBrushes.Control), tx, Height - TabH, w, TabH - 2)
                g.DrawRectangle(Pens.Gray, tx, Height - TabH, w, TabH - 2)
                g.DrawString(sh.Name, Font, Brushes.Black, tx + 6, Height - TabH + 4)
                tx += w
            Next
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            Focus()
            If e.Y >= Height - TabH Then
                ' A click on a sheet tab makes that sheet active.
                Dim tx = 2
                Using g = CreateGraphics()
                    For Each sh In _book.Sheets1
                        If sh.XL.Visibility <> ClosedXML.Excel.XLWorksheetVisibility.Visible Then Continue For
                        Dim w = CInt(g.MeasureString(sh.Name, Font).Width) + 12
                        If e.X >= tx AndAlso e.X < tx + w Then _book.SetActive(sh)
                        tx += w
                    Next
                End Using
            Else
                Dim r = Lay(True).LastOrDefault(Function(p) p.Value <= e.Y)
                Dim c = Lay(False).LastOrDefault(Function(p) p.Value <= e.X)
                If e.Y >= HeadH AndAlso e.X >= HeadW Then
                    CloseCellEditor(CellEditorEnterValueMode.Default)
                    SelectedCell = ActiveWorksheet.Cells(r.Key, c.Key)
                End If
            End If
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseDoubleClick(e As MouseEventArgs)
            MyBase.OnMouseDoubleClick(e)
            StartEdit(Nothing)
        End Sub

        Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
            MyBase.OnMouseWheel(e)
            ActiveWorksheet.ScrollRow = Math.Max(0, ActiveWorksheet.ScrollRow - Math.Sign(e.Delta) * 3)
            Invalidate()
        End Sub

        Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
            Return True
        End Function

        ''' <summary>Opens the active cell for typing unless the sheet protects it or a handler cancels.</summary>
        Private Sub StartEdit(first As String)
            Dim c = ActiveCell
            If ActiveWorksheet.IsProtected AndAlso c.XLCell.Style.Protection.Locked Then Return
            Dim e As New SpreadsheetCellCancelEventArgs(c)
            RaiseEvent CellBeginEdit(Me, e)
            If e.Cancel Then Return
            _edit = If(first, If(c.XLCell.HasFormula, "=" & c.XLCell.FormulaA1, c.DisplayText))
            Invalidate()
        End Sub

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.Handled Then Return
            Dim s = ActiveWorksheet
            Dim r = ActiveCell.RowIndex
            Dim c = ActiveCell.ColumnIndex
            Select Case e.KeyCode
                Case Keys.F2
                    If _edit Is Nothing Then StartEdit(Nothing)
                    Return
                Case Keys.Escape
                    _edit = Nothing
                    Invalidate()
                    Return
                Case Keys.Back
                    If _edit IsNot Nothing AndAlso _edit <> "" Then _edit = _edit.Substring(0, _edit.Length - 1)
                    Invalidate()
                    Return
                Case Keys.Delete
                    If _edit Is Nothing AndAlso Not (s.IsProtected AndAlso ActiveCell.XLCell.Style.Protection.Locked) Then
                        ActiveCell.SetValue(Nothing)
                        RaiseEvent CellValueChanged(Me, New SpreadsheetCellEventArgs(ActiveCell))
                    End If
                    Return
                Case Keys.Enter, Keys.Down
                    r += 1
                Case Keys.Up
                    r -= 1
                Case Keys.Tab, Keys.Right
                    c += 1
                Case Keys.Left
                    c -= 1
                Case Else
                    Return
            End Select
            If _edit IsNot Nothing AndAlso (e.KeyCode = Keys.Left OrElse e.KeyCode = Keys.Right) Then Return
            CloseCellEditor(CellEditorEnterValueMode.Default)
            SelectedCell = s.Cells(Math.Max(0, r), Math.Max(0, c))
            ' Moving past the last row or column in view scrolls by one.
            Dim rows = Lay(True)
            Dim cols = Lay(False)
            If rows.Count > 0 AndAlso (r < s.ScrollRow OrElse r >= rows.Last().Key) Then s.ScrollRow = Math.Max(0, If(r < s.ScrollRow, r, s.ScrollRow + 1))
            If cols.Count > 0 AndAlso (c < s.ScrollColumn OrElse c >= cols.Last().Key) Then s.ScrollColumn = Math.Max(0, If(c < s.ScrollColumn, c, s.ScrollColumn + 1))
            Invalidate()
        End Sub

        Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
            MyBase.OnKeyPress(e)
            If e.Handled OrElse Char.IsControl(e.KeyChar) Then Return
            If _edit Is Nothing Then StartEdit("")
            If _edit Is Nothing Then Return
            _edit &= e.KeyChar
            Invalidate()
        End Sub
    End Class
End Namespace
