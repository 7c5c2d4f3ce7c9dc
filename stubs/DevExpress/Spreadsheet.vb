' Stands in for DevExpress.Spreadsheet (workbook, sheets, cells, ranges, filters, search) and
' DevExpress.Utils.IBatchUpdateable. Each workbook is a ClosedXML XLWorkbook; indexes are zero-based.
Imports ClosedXML.Excel

Namespace DevExpress.Utils
    Public Interface IBatchUpdateable
        Sub BeginUpdate()
        Sub EndUpdate()
        ReadOnly Property IsUpdateLocked As Boolean
    End Interface
End Namespace

Namespace DevExpress.Spreadsheet.Export
    Public Enum DataTableExporterAction
        [Continue]
    End Enum

    Public Class CellValueConversionErrorEventArgs
        Inherits EventArgs
        Public Property Cell As DevExpress.Spreadsheet.Cell
        Public Property DataTableValue As Object
        Public Property Action As DataTableExporterAction
    End Class
End Namespace

Namespace DevExpress.Spreadsheet
    ''' <summary>
    ''' Only Xlsm is declared here, while DevExpress's DocumentFormat also names formats such as
    ''' Xlsx, Xls and Csv.
    ''' </summary>
    Public Enum DocumentFormat
        Xlsm
    End Enum

    <Flags> Public Enum WorksheetProtectionPermissions
        [Default] = 0
        Objects = 1
        Scenarios = 2
    End Enum

    <Flags> Public Enum PasteSpecial
        Formulas = 1
    End Enum

    Public Enum SpreadsheetHorizontalAlignment
        Right
    End Enum

    Public Enum SearchBy
        Rows
        Columns
    End Enum

    Public Enum SearchIn
        Formulas
        Values
    End Enum

    Public Enum FilterComparisonOperator
        Equal
    End Enum

    Public Class ActiveSheetChangedEventArgs
        Inherits EventArgs
    End Class

    Public Class SearchOptions
        Public Property SearchBy As SearchBy
        Public Property SearchIn As SearchIn
        Public Property MatchEntireCellContents As Boolean
    End Class

    ''' <summary>A cell value: empty (Nothing), text, number, Boolean or date.</summary>
    Public Class CellValue
        Implements IConvertible
        Friend ReadOnly Raw As Object

        Friend Sub New(v As Object)
            If TypeOf v Is CellValue Then v = DirectCast(v, CellValue).Raw
            If v IsNot Nothing AndAlso Not (TypeOf v Is String OrElse TypeOf v Is Boolean OrElse TypeOf v Is Date) Then
                If TypeOf v Is IConvertible AndAlso IsNumeric(v) Then v = Convert.ToDouble(v) Else v = v.ToString()
            End If
            Raw = v
        End Sub

        Public Overrides Function ToString() As String
            Return If(Raw Is Nothing, "", Convert.ToString(Raw))
        End Function

        Public Shared Widening Operator CType(v As String) As CellValue
            Return New CellValue(v)
        End Operator
        Public Shared Widening Operator CType(v As Double) As CellValue
            Return New CellValue(v)
        End Operator
        Public Shared Narrowing Operator CType(v As CellValue) As String
            Return If(v Is Nothing, "", v.ToString())
        End Operator
        Public Shared Operator =(a As CellValue, b As String) As Boolean
            Return CStr(a) = b
        End Operator
        Public Shared Operator <>(a As CellValue, b As String) As Boolean
            Return CStr(a) <> b
        End Operator

        ' IConvertible lets Val, CDbl, CStr and the late-bound operators read the value as Object.
        Private ReadOnly Property Inner As IConvertible
            Get
                Return If(DirectCast(Raw, IConvertible), "")
            End Get
        End Property
        Public Function GetTypeCode() As TypeCode Implements IConvertible.GetTypeCode
            Return Inner.GetTypeCode()
        End Function
        Public Function ToBoolean(p As IFormatProvider) As Boolean Implements IConvertible.ToBoolean
            Return Inner.ToBoolean(p)
        End Function
        Public Function ToChar(p As IFormatProvider) As Char Implements IConvertible.ToChar
            Return Inner.ToChar(p)
        End Function
        Public Function ToSByte(p As IFormatProvider) As SByte Implements IConvertible.ToSByte
            Return Inner.ToSByte(p)
        End Function
        Public Function ToByte(p As IFormatProvider) As Byte Implements IConvertible.ToByte
            Return Inner.ToByte(p)
        End Function
        Public Function ToInt16(p As IFormatProvider) As Short Implements IConvertible.ToInt16
            Return Inner.ToInt16(p)
        End Function
        Public Function ToUInt16(p As IFormatProvider) As UShort Implements IConvertible.ToUInt16
            Return Inner.ToUInt16(p)
        End Function
        Public Function ToInt32(p As IFormatProvider) As Integer Implements IConvertible.ToInt32
            Return Inner.ToInt32(p)
        End Function
        Public Function ToUInt32(p As IFormatProvider) As UInteger Implements IConvertible.ToUInt32
            Return Inner.ToUInt32(p)
        End Function
        Public Function ToInt64(p As IFormatProvider) As Long Implements IConvertible.ToInt64
            Return Inner.ToInt64(p)
        End Function
        Public Function ToUInt64(p As IFormatProvider) As ULong Implements IConvertible.ToUInt64
            Return Inner.ToUInt64(p)
        End Function
        Public Function ToSingle(p As IFormatProvider) As Single Implements IConvertible.ToSingle
            Return Inner.ToSingle(p)
        End Function
        Public Function ToDouble(p As IFormatProvider) As Double Implements IConvertible.ToDouble
            Return Inner.ToDouble(p)
        End Function
        Public Function ToDecimal(p As IFormatProvider) As Decimal Implements IConvertible.ToDecimal
            Return Inner.ToDecimal(p)
        End Function
        Public Function ToDateTime(p As IFormatProvider) As Date Implements IConvertible.ToDateTime
            Return Inner.ToDateTime(p)
        End Function
        Public Function ToString1(p As IFormatProvider) As String Implements IConvertible.ToString
            Return Inner.ToString(p)
        End Function
        Public Function ToType(t As Type, p As IFormatProvider) As Object Implements IConvertible.ToType
            Return Inner.ToType(t, p)
        End Function
    End Class

    ''' <summary>An AutoFilter criterion: a number, a text or the blank marker.</summary>
    Public Class FilterValue
        Public Shared ReadOnly FilterByBlank As New FilterValue(Nothing)
        Friend ReadOnly Raw As Object

        Private Sub New(v As Object)
            Raw = v
        End Sub

        Public Shared Widening Operator CType(v As Double) As FilterValue
            Return New FilterValue(v)
        End Operator
        Public Shared Widening Operator CType(v As String) As FilterValue
            Return New FilterValue(v)
        End Operator

        Friend Function Matches(c As IXLCell) As Boolean
            Dim v = Cell.RawOf(c)
            Dim d As Double
            If Raw Is Nothing OrElse v Is Nothing Then Return Raw Is v
            If TypeOf Raw Is Double AndAlso (TypeOf v Is Double OrElse Double.TryParse(Cell.TextOf(c), d)) Then Return If(TypeOf v Is Double, CDbl(v), d) = CDbl(Raw)
            ' A text criterion with * or ? matches as a wildcard pattern ("*ABC*": contains ABC).
            Dim pattern = "^" & Text.RegularExpressions.Regex.Escape(Raw.ToString()).Replace("\*", ".*").Replace("\?", ".") & "$"
            If Raw.ToString().IndexOfAny({"*"c, "?"c}) >= 0 Then Return Text.RegularExpressions.Regex.IsMatch(Cell.TextOf(c), pattern, Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.Singleline)
            Return String.Equals(Cell.TextOf(c), Raw.ToString(), StringComparison.OrdinalIgnoreCase)
        End Function
    End Class

    Public Interface IWorkbook
        Inherits DevExpress.Utils.IBatchUpdateable
        ReadOnly Property Worksheets As WorksheetCollection
        ReadOnly Property Sheets As SheetCollection
        ReadOnly Property IsProtected As Boolean
        Sub Protect(password As String, lockStructure As Boolean, lockWindows As Boolean)
        Function LoadDocument(fileName As String, format As DocumentFormat) As Boolean
        Sub SaveDocument(fileName As String, format As DocumentFormat)
    End Interface

    ''' <summary>The workbook: a ClosedXML XLWorkbook with the active sheet and an update counter.</summary>
    Public Class Workbook
        Implements IWorkbook
        Friend XL As XLWorkbook
        Friend ReadOnly Sheets1 As New List(Of Worksheet)
        Friend Active As Worksheet
        Private _updates As Integer
        ''' <summary>Raised when the content changed outside a BeginUpdate/EndUpdate pair.</summary>
        Friend Event Changed As EventHandler
        Friend Event ActiveChanged As EventHandler
        Friend Event Loaded As EventHandler
        Friend Event SelectionMoved As EventHandler

        Public Sub New()
            XL = New XLWorkbook()
            XL.AddWorksheet("Sheet1")
            Attach(Nothing)
        End Sub

        Private Sub Attach(codeNames As Dictionary(Of String, String))
            Sheets1.Clear()
            For Each ws As IXLWorksheet In XL.Worksheets
                Dim code As String = Nothing
                If codeNames IsNot Nothing Then codeNames.TryGetValue(ws.Name, code)
                Sheets1.Add(New Worksheet(Me, ws, If(code, "")))
            Next
            Active = Sheets1.FirstOrDefault(Function(s) s.XL.TabActive AndAlso s.XL.Visibility = XLWorksheetVisibility.Visible)
            If Active Is Nothing Then Active = Sheets1.FirstOrDefault(Function(s) s.XL.Visibility = XLWorksheetVisibility.Visible)
        End Sub

        Public ReadOnly Property Worksheets As WorksheetCollection Implements IWorkbook.Worksheets
            Get
                Return New WorksheetCollection(Me)
            End Get
        End Property

        Public ReadOnly Property Sheets As SheetCollection Implements IWorkbook.Sheets
            Get
                Return New SheetCollection(Me)
            End Get
        End Property

        Public ReadOnly Property IsProtected As Boolean Implements IWorkbook.IsProtected
            Get
                Return XL.IsProtected
            End Get
        End Property

        Public Sub Protect(password As String, lockStructure As Boolean, lockWindows As Boolean) Implements IWorkbook.Protect
            If XL.IsProtected Then Return
            Dim allowed As XLWorkbookProtectionElements = XLWorkbookProtectionElements.Everything
            If lockStructure Then allowed = allowed And Not XLWorkbookProtectionElements.Structure
            If lockWindows Then allowed = allowed And Not XLWorkbookProtectionElements.Windows
            XL.Protect(password, XLProtectionAlgorithm.Algorithm.SimpleHash, allowed)
        End Sub

        ''' <summary>
        ''' The format argument is not read here, unlike DevExpress, which loads the file in the
        ''' format given. The result is always True: a file that can't be opened surfaces as an
        ''' exception from the OpenXml or ClosedXML call instead.
        ''' </summary>
        Public Function LoadDocument(fileName As String, format As DocumentFormat) As Boolean Implements IWorkbook.LoadDocument
            Dim codeNames As New Dictionary(Of String, String)
            ' ClosedXML drops the sheets' code names; they are read from the package itself.
            Using doc = Global.DocumentFormat.OpenXml.Packaging.SpreadsheetDocument.Open(fileName, False)
                For Each sh As Global.DocumentFormat.OpenXml.Spreadsheet.Sheet In doc.WorkbookPart.Workbook.Sheets
                    Dim part = TryCast(doc.WorkbookPart.GetPartById(sh.Id), Global.DocumentFormat.OpenXml.Packaging.WorksheetPart)
                    Dim pr = part?.Worksheet.SheetProperties
                    If pr?.CodeName IsNot Nothing Then codeNames(sh.Name) = pr.CodeName.Value
                Next
            End Using
            XL = New XLWorkbook(fileName)
            Attach(codeNames)
            RaiseEvent Loaded(Me, EventArgs.Empty)
            Return True
        End Function

        ''' <summary>
        ''' The format argument is not read here, unlike DevExpress, which saves in the format
        ''' given; ClosedXML's SaveAs decides the output on its own.
        ''' </summary>
        Public Sub SaveDocument(fileName As String, format As DocumentFormat) Implements IWorkbook.SaveDocument
            XL.SaveAs(fileName)
        End Sub

        Public Sub BeginUpdate() Implements DevExpress.Utils.IBatchUpdateable.BeginUpdate
            _updates += 1
        End Sub

        Public Sub EndUpdate() Implements DevExpress.Utils.IBatchUpdateable.EndUpdate
            If _updates > 0 Then _updates -= 1
            Touch()
        End Sub

        Public ReadOnly Property IsUpdateLocked As Boolean Implements DevExpress.Utils.IBatchUpdateable.IsUpdateLocked
            Get
                Return _updates > 0
            End Get
        End Property

        ''' <summary>After rows move: ClosedXML keeps parsed formulas bound to the cells they named
        ''' before; a new formula engine per sheet parses them again.</summary>
        Friend Sub Reparse()
            For Each ws In Sheets1
                ws.XL.GetType().GetField("_calcEngine", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.SetValue(ws.XL, Nothing)
            Next
        End Sub

        Friend Sub RaiseSelection()
            RaiseEvent SelectionMoved(Me, EventArgs.Empty)
        End Sub

        Friend Sub Touch()
            If _updates = 0 Then RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Friend Sub SetActive(s As Worksheet)
            If s Is Active Then Return
            Active = s
            XL.Worksheets.ToList().ForEach(Sub(w) w.TabActive = (w Is s.XL))
            RaiseEvent ActiveChanged(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class WorksheetCollection
        Private ReadOnly _book As Workbook

        Friend Sub New(book As Workbook)
            _book = book
        End Sub

        ''' <summary>A sheet by zero-based position.</summary>
        Default Public ReadOnly Property Item(index As Integer) As Worksheet
            Get
                Return _book.Sheets1(index)
            End Get
        End Property

        Default Public ReadOnly Property Item(name As String) As Worksheet
            Get
                Dim s = _book.Sheets1.FirstOrDefault(Function(w) String.Equals(w.Name, name, StringComparison.OrdinalIgnoreCase))
                If s Is Nothing Then Throw New ArgumentException("There is no worksheet named " & name)
                Return s
            End Get
        End Property

        Public Property ActiveWorksheet As Worksheet
            Get
                Return _book.Active
            End Get
            Set(value As Worksheet)
                _book.SetActive(value)
            End Set
        End Property
    End Class

    Public Class SheetCollection
        Private ReadOnly _book As Workbook

        Friend Sub New(book As Workbook)
            _book = book
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _book.Sheets1.Count
            End Get
        End Property
    End Class

    ''' <summary>Worksheet.Range: a range by its A1 reference.</summary>
    Public Interface IRangeProvider
        Default ReadOnly Property Item(reference As String) As Range
    End Interface

    ''' <summary>Worksheet.Cells: the whole sheet as a range; also a range by its A1 reference.</summary>
    Public Class CellCollection
        Inherits Range
        Implements IRangeProvider

        Friend Sub New(sheet As Worksheet)
            MyBase.New(sheet, 0, 0, 1048575, 16383)
        End Sub

        Default Public Overloads ReadOnly Property Item(reference As String) As Range Implements IRangeProvider.Item
            Get
                Dim a = Sheet.XL.Range(reference).RangeAddress
                Return New Range(Sheet, a.FirstAddress.RowNumber - 1, a.FirstAddress.ColumnNumber - 1, a.LastAddress.RowNumber - 1, a.LastAddress.ColumnNumber - 1)
            End Get
        End Property
    End Class

    Public Class RowCollection
        Private ReadOnly _sheet As Worksheet

        Friend Sub New(sheet As Worksheet)
            _sheet = sheet
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As Row
            Get
                Return New Row(_sheet, index)
            End Get
        End Property
    End Class

    Public Class Row
        Private ReadOnly _sheet As Worksheet
        Private ReadOnly _index As Integer

        Friend Sub New(sheet As Worksheet, index As Integer)
            _sheet = sheet
            _index = index
        End Sub

        ''' <summary>Deletes the row; the rows below move up.</summary>
        Public Sub Delete()
            _sheet.XL.Row(_index + 1).Delete()
            _sheet.Book.Reparse()
            _sheet.Book.Touch()
        End Sub
    End Class

    Public Class Worksheet
        Friend ReadOnly Book As Workbook
        Friend ReadOnly XL As IXLWorksheet
        Private _selected As Range
        Private _filter As SheetAutoFilter
        ''' <summary>First row and column shown in the scrolling part of the sheet.</summary>
        Friend ScrollRow As Integer
        Friend ScrollColumn As Integer

        Friend Sub New(book As Workbook, ws As IXLWorksheet, codeName As String)
            Me.Book = book
            XL = ws
            Me.CodeName = codeName
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return XL.Name
            End Get
        End Property

        Public ReadOnly Property CodeName As String

        Public ReadOnly Property Cells As CellCollection
            Get
                Return New CellCollection(Me)
            End Get
        End Property

        Public ReadOnly Property Range As IRangeProvider
            Get
                Return Cells
            End Get
        End Property

        Default Public ReadOnly Property Item(rowIndex As Integer, columnIndex As Integer) As Cell
            Get
                Return New Cell(Me, rowIndex, columnIndex)
            End Get
        End Property

        Public ReadOnly Property Rows As RowCollection
            Get
                Return New RowCollection(Me)
            End Get
        End Property

        Public ReadOnly Property AutoFilter As SheetAutoFilter
            Get
                If _filter Is Nothing Then _filter = New SheetAutoFilter(Me)
                Return _filter
            End Get
        End Property

        ''' <summary>
        ''' Write-only in this stub, while DevExpress's Worksheet.Visible can also be read.
        ''' </summary>
        Public WriteOnly Property Visible As Boolean
            Set(value As Boolean)
                XL.Visibility = If(value, XLWorksheetVisibility.Visible, XLWorksheetVisibility.Hidden)
                ' A hidden sheet can't stay active; the first visible one takes its place.
                Dim other = Book.Sheets1.FirstOrDefault(Function(w) w.XL.Visibility = XLWorksheetVisibility.Visible)
                If Not value AndAlso Book.Active Is Me AndAlso other IsNot Nothing Then Book.SetActive(other)
                Book.Touch()
            End Set
        End Property

        Public ReadOnly Property IsProtected As Boolean
            Get
                Return XL.IsProtected
            End Get
        End Property

        Public Sub Protect(password As String, permissions As WorksheetProtectionPermissions)
            If XL.IsProtected Then Return
            Dim allowed As XLSheetProtectionElements = XLSheetProtectionElements.SelectEverything
            If (permissions And WorksheetProtectionPermissions.Objects) <> 0 Then allowed = allowed Or XLSheetProtectionElements.EditObjects
            If (permissions And WorksheetProtectionPermissions.Scenarios) <> 0 Then allowed = allowed Or XLSheetProtectionElements.EditScenarios
            XL.Protect(password, XLProtectionAlgorithm.Algorithm.SimpleHash, allowed)
        End Sub

        ''' <summary>False when the password is wrong and the sheet stays protected.</summary>
        Public Function Unprotect(password As String) As Boolean
            If Not XL.IsProtected Then Return True
            Try
                XL.Unprotect(password)
                Return True
            Catch ex As ArgumentException
                Return False
            End Try
        End Function

        ''' <summary>A1 to the last used cell.</summary>
        Public Function GetDataRange() As Range
            Dim last = XL.LastCellUsed()
            If last Is Nothing Then Return New Range(Me, 0, 0, 0, 0)
            Return New Range(Me, 0, 0, last.Address.RowNumber - 1, XL.LastColumnUsed().ColumnNumber() - 1)
        End Function

        Public Property SelectedCell As Range
            Get
                If _selected Is Nothing Then _selected = New Range(Me, 0, 0, 0, 0)
                Return _selected
            End Get
            Set(value As Range)
                _selected = value
                If Book.Active Is Me Then Book.RaiseSelection()
                Book.Touch()
            End Set
        End Property

        Public Sub ScrollTo(target As Range)
            ScrollRow = target.TopRowIndex
            ScrollColumn = target.LeftColumnIndex
            Book.Touch()
        End Sub

        ''' <summary>Freezes rows from the range's top row down to rowOffset rows below it.</summary>
        Public Sub FreezeRows(rowOffset As Integer, Optional visibleRange As Range = Nothing)
            FreezePanes(rowOffset, -1, visibleRange)
        End Sub

        Public Sub FreezeColumns(columnOffset As Integer, Optional visibleRange As Range = Nothing)
            FreezePanes(-1, columnOffset, visibleRange)
        End Sub

        Public Sub FreezePanes(rowOffset As Integer, columnOffset As Integer, Optional visibleRange As Range = Nothing)
            Dim top = If(visibleRange Is Nothing, 0, visibleRange.TopRowIndex)
            Dim left = If(visibleRange Is Nothing, 0, visibleRange.LeftColumnIndex)
            XL.SheetView.SplitRow = If(rowOffset < 0, 0, top + rowOffset + 1)
            XL.SheetView.SplitColumn = If(columnOffset < 0, 0, left + columnOffset + 1)
            Book.Touch()
        End Sub

        Public Sub UnfreezePanes()
            XL.SheetView.SplitRow = 0
            XL.SheetView.SplitColumn = 0
            Book.Touch()
        End Sub

        Public Sub Clear(target As Range)
            target.Clear()
        End Sub

        ''' <summary>The used cells whose value (or formula) matches, row by row or column by column.</summary>
        ' Lazy, as the real one: each enumeration searches the sheet anew.
        Public Iterator Function Search(text As String, options As SearchOptions) As IEnumerable(Of Cell)
            Dim found As New List(Of Cell)
            For Each c As IXLCell In XL.CellsUsed()
                Dim s As String = If(options.SearchIn = SearchIn.Formulas AndAlso c.HasFormula, "=" & c.FormulaA1, Cell.TextOf(c))
                If If(options.MatchEntireCellContents, String.Equals(s, text, StringComparison.OrdinalIgnoreCase),
                      s.IndexOf(text, StringComparison.OrdinalIgnoreCase) >= 0) Then
                    found.Add(New Cell(Me, c.Address.RowNumber - 1, c.Address.ColumnNumber - 1))
                End If
            Next
            For Each c As Cell In If(options.SearchBy = SearchBy.Columns, found.OrderBy(Function(x) x.ColumnIndex).ThenBy(Function(x) x.RowIndex), found.OrderBy(Function(x) x.RowIndex).ThenBy(Function(x) x.ColumnIndex)).ToList()
                Yield c
            Next
        End Function
    End Class

    Public Interface Formatting
        WriteOnly Property NumberFormat As String
    End Interface

    Public Class Protection
        Private ReadOnly _r As Range

        Friend Sub New(r As Range)
            _r = r
        End Sub

        ''' <summary>A whole-column range ("FY:FY") sets the columns' own format, not one on each of its
        ''' million cells (which made that step and every later save take tens of seconds).</summary>
        Public WriteOnly Property Locked As Boolean
            Set(value As Boolean)
                ' Locked can only be set in this stub, while DevExpress's Protection.Locked can
                ' also be read back.
                If _r.TopRowIndex = 0 AndAlso _r.BottomRowIndex = 1048575 Then
                    _r.Sheet.XL.Columns(_r.LeftColumnIndex + 1, _r.RightColumnIndex + 1).Style.Protection.Locked = value
                Else
                    _r.XLRange.Style.Protection.Locked = value
                End If
            End Set
        End Property
    End Class

    Public Class Alignment
        Private ReadOnly _r As Range

        Friend Sub New(r As Range)
            _r = r
        End Sub

        Public WriteOnly Property Horizontal As SpreadsheetHorizontalAlignment
            Set(value As SpreadsheetHorizontalAlignment)
                _r.XLRange.Style.Alignment.Horizontal = CType([Enum].Parse(GetType(XLAlignmentHorizontalValues), value.ToString()), XLAlignmentHorizontalValues)
                _r.Sheet.Book.Touch()
            End Set
        End Property
    End Class

    Public Class SpreadsheetFont
        Private ReadOnly _r As Range

        Friend Sub New(r As Range)
            _r = r
        End Sub

        Public WriteOnly Property Color As Color
            Set(value As Color)
                _r.XLRange.Style.Font.FontColor = XLColor.FromColor(value)
                _r.Sheet.Book.Touch()
            End Set
        End Property
    End Class

    ''' <summary>A rectangle of cells, zero-based and inclusive.</summary>
    Public Class Range
        Implements Formatting
        Friend ReadOnly Sheet As Worksheet
        Public ReadOnly Property TopRowIndex As Integer
        Public ReadOnly Property LeftColumnIndex As Integer
        Public ReadOnly Property BottomRowIndex As Integer
        ''' <summary>
        ''' Friend here, while DevExpress's Range exposes RightColumnIndex publicly.
        ''' </summary>
        Friend ReadOnly Property RightColumnIndex As Integer

        Friend Sub New(sheet As Worksheet, r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer)
            If r1 < 0 OrElse c1 < 0 Then Throw New ArgumentOutOfRangeException("rowIndex", "Cell indexes start at 0.")
            Me.Sheet = sheet
            TopRowIndex = r1
            LeftColumnIndex = c1
            BottomRowIndex = r2
            RightColumnIndex = c2
        End Sub

        ''' <summary>The cell at the given offsets from the range's top-left cell.</summary>
        Default Public ReadOnly Property Item(rowOffset As Integer, columnOffset As Integer) As Cell
            Get
                Return New Cell(Sheet, TopRowIndex + rowOffset, LeftColumnIndex + columnOffset)
            End Get
        End Property

        Friend ReadOnly Property XLRange As IXLRange
            Get
                Return Sheet.XL.Range(TopRowIndex + 1, LeftColumnIndex + 1, BottomRowIndex + 1, RightColumnIndex + 1)
            End Get
        End Property

        Friend ReadOnly Property XLCell As IXLCell
            Get
                Return Sheet.XL.Cell(TopRowIndex + 1, LeftColumnIndex + 1)
            End Get
        End Property

        Public ReadOnly Property Protection As Protection
            Get
                Return New Protection(Me)
            End Get
        End Property

        Public ReadOnly Property Alignment As Alignment
            Get
                Return New Alignment(Me)
            End Get
        End Property

        Public ReadOnly Property Font As SpreadsheetFont
            Get
                Return New SpreadsheetFont(Me)
            End Get
        End Property

        ''' <summary>The first cell's fill; a colour that has a name comes back as that named colour.</summary>
        Public Property FillColor As Color
            Get
                Dim f = XLCell.Style.Fill
                If f.PatternType = XLFillPatternValues.None Then Return Color.Empty
                Try
                    Return Named(If(f.PatternType = XLFillPatternValues.Solid, f.BackgroundColor, f.PatternColor).Color)
                Catch ex As Exception
                    Return Color.Empty
                End Try
            End Get
            Set(value As Color)
                If value.IsEmpty Then
                    XLRange.Style.Fill.PatternType = XLFillPatternValues.None
                Else
                    XLRange.Style.Fill.BackgroundColor = XLColor.FromColor(value)
                End If
                Sheet.Book.Touch()
            End Set
        End Property

        Private Shared _names As Dictionary(Of Integer, Color)

        Private Shared Function Named(c As Color) As Color
            If _names Is Nothing Then
                _names = New Dictionary(Of Integer, Color)
                For Each k As KnownColor In [Enum].GetValues(GetType(KnownColor))
                    Dim n = Color.FromKnownColor(k)
                    If Not n.IsSystemColor AndAlso n.A = 255 AndAlso Not _names.ContainsKey(n.ToArgb()) Then _names(n.ToArgb()) = n
                Next
            End If
            Dim found As Color
            Return If(_names.TryGetValue(c.ToArgb(), found), found, c)
        End Function

        Public WriteOnly Property NumberFormat As String Implements Formatting.NumberFormat
            Set(value As String)
                XLRange.Style.NumberFormat.Format = value
                Sheet.Book.Touch()
            End Set
        End Property

        Public WriteOnly Property Formula As String
            Set(value As String)
                XLRange.FormulaA1 = value
                Sheet.Book.Touch()
            End Set
        End Property

        ''' <summary>The first cell's value.</summary>
        Public Property Value As CellValue
            Get
                Return New CellValue(Cell.RawOf(XLCell))
            End Get
            Set(v As CellValue)
                SetValue(v)
            End Set
        End Property

        ''' <summary>The first cell's value as its number format shows it.</summary>
        Public ReadOnly Property DisplayText As String
            Get
                Return Cell.TextOf(XLCell)
            End Get
        End Property

        ''' <summary>Puts the value in every cell of the range: text stays text, numbers stay numbers.</summary>
        Public Sub SetValue(v As Object)
            Dim raw = New CellValue(v).Raw
            For Each c As IXLCell In XLRange.Cells(False)
                If raw Is Nothing Then
                    c.Clear(XLClearOptions.Contents)
                ElseIf TypeOf raw Is String Then
                    c.SetValue(Of String)(CStr(raw))
                Else
                    c.Value = raw
                End If
            Next
            Sheet.Book.Touch()
        End Sub

        ''' <summary>Fills the range from source, repeating it; formulas are shifted as by copy and paste.</summary>
        Public Sub CopyFrom(source As Range, mode As PasteSpecial)
            ' The mode argument is not read. Each target cell gets the source cell's formula, or
            ' its value when it has none, and no formatting, whatever flags are passed; DevExpress
            ' pastes what the flags select.
            Dim h = source.BottomRowIndex - source.TopRowIndex + 1
            Dim w = source.RightColumnIndex - source.LeftColumnIndex + 1
            For r = TopRowIndex To BottomRowIndex
                For c = LeftColumnIndex To RightColumnIndex
                    Dim s = source.Sheet.XL.Cell(source.TopRowIndex + (r - TopRowIndex) Mod h + 1, source.LeftColumnIndex + (c - LeftColumnIndex) Mod w + 1)
                    Dim d = Sheet.XL.Cell(r + 1, c + 1)
                    If s.HasFormula Then d.FormulaR1C1 = s.FormulaR1C1 Else d.Value = s.Value
                Next
            Next
            Sheet.Book.Touch()
        End Sub

        Public Sub Clear()
            XLRange.Clear()
            Sheet.Book.Touch()
        End Sub

        Public Function IsIntersecting(other As Range) As Boolean
            Return other.TopRowIndex <= BottomRowIndex AndAlso other.BottomRowIndex >= TopRowIndex AndAlso
                other.LeftColumnIndex <= RightColumnIndex AndAlso other.RightColumnIndex >= LeftColumnIndex
        End Function

        ''' <summary>"A1" for one cell, "A1:C4" for more.</summary>
        Public Function GetReferenceA1() As String
            Dim a = XLCell.Address.ToStringRelative()
            If BottomRowIndex = TopRowIndex AndAlso RightColumnIndex = LeftColumnIndex Then Return a
            Return a & ":" & Sheet.XL.Cell(BottomRowIndex + 1, RightColumnIndex + 1).Address.ToStringRelative()
        End Function
    End Class

    Public Class Cell
        Inherits Range

        Friend Sub New(sheet As Worksheet, row As Integer, column As Integer)
            MyBase.New(sheet, row, column, row, column)
        End Sub

        Public ReadOnly Property RowIndex As Integer
            Get
                Return TopRowIndex
            End Get
        End Property

        Public ReadOnly Property ColumnIndex As Integer
            Get
                Return LeftColumnIndex
            End Get
        End Property

        ''' <summary>The stored value; a formula gives its result (the saved one when it can't be worked out here).</summary>
        Friend Shared Function RawOf(c As IXLCell) As Object
            If c.IsEmpty() AndAlso Not c.HasFormula Then Return Nothing
            Dim v As Object
            Try
                v = c.Value
            Catch ex As Exception
                v = c.CachedValue
            End Try
            If TypeOf v Is String AndAlso CStr(v) = "" Then Return Nothing
            Return v
        End Function

        ' Excel's built-in number formats by id (a cell that uses one carries no format text).
        Private Shared ReadOnly Builtin As New Dictionary(Of Integer, String) From {
            {1, "0"}, {2, "0.00"}, {3, "#,##0"}, {4, "#,##0.00"}, {9, "0%"}, {10, "0.00%"}, {11, "0.00E+00"},
            {14, "dd-mm-yyyy"}, {15, "d-mmm-yy"}, {16, "d-mmm"}, {17, "mmm-yy"}, {20, "h:mm"}, {21, "h:mm:ss"}, {22, "dd-mm-yyyy h:mm"}}

        ''' <summary>The value as its number format shows it.</summary>
        Friend Shared Function TextOf(c As IXLCell) As String
            Dim v = RawOf(c)
            If v Is Nothing OrElse TypeOf v Is String Then Return If(CStr(v), "")
            If TypeOf v Is Boolean Then Return If(CBool(v), "TRUE", "FALSE")
            Dim fmt = c.Style.NumberFormat.Format
            If fmt = "" Then Builtin.TryGetValue(c.Style.NumberFormat.NumberFormatId, fmt)
            Try
                If fmt <> "" Then Return New ExcelNumberFormat.NumberFormat(fmt).Format(v, Globalization.CultureInfo.CurrentCulture)
            Catch ex As Exception
            End Try
            Return If(TypeOf v Is Date, CDate(v).ToShortDateString(), Convert.ToString(v))
        End Function
    End Class

    Public Class SortState
        Private ReadOnly _f As AutoFilterBase

        Friend Sub New(f As AutoFilterBase)
            _f = f
        End Sub

        ''' <summary>Sorts the filtered rows (below the header) by the column at the given offset.</summary>
        Public Sub Sort(columnOffset As Integer, descending As Boolean)
            Dim r = _f.Area
            If r Is Nothing OrElse _f.LastRow() <= r.TopRowIndex Then Return
            Dim rows = r.Sheet.XL.Range(r.TopRowIndex + 2, r.LeftColumnIndex + 1, _f.LastRow() + 1, r.RightColumnIndex + 1)
            ' Formulas held in R1C1 form move with their rows and keep pointing at their own row.
            For Each c In rows.CellsUsed(Function(x) x.HasFormula)
                c.FormulaR1C1 = c.FormulaR1C1
            Next
            rows.Sort(columnOffset + 1, If(descending, XLSortOrder.Descending, XLSortOrder.Ascending))
            r.Sheet.Book.Reparse()
            r.Sheet.Book.Touch()
        End Sub
    End Class

    ''' <summary>Criteria per column of the filter area; the rows below the header that fail any are hidden.</summary>
    Public Class AutoFilterBase
        Friend ReadOnly Sheet As Worksheet
        Friend Area As Range
        Friend ReadOnly Criteria As New Dictionary(Of Integer, Func(Of IXLCell, Boolean))

        Friend Sub New(sheet As Worksheet)
            Me.Sheet = sheet
        End Sub

        Public ReadOnly Property Columns As AutoFilterColumnCollection
            Get
                Return New AutoFilterColumnCollection(Me)
            End Get
        End Property

        ''' <summary>Removes the filter and shows its rows again.</summary>
        Public Sub Disable()
            If Area IsNot Nothing Then Sheet.XL.Rows(Area.TopRowIndex + 1, LastRow() + 1).Unhide()
            Area = Nothing
            Criteria.Clear()
            Sheet.Book.Touch()
        End Sub

        ''' <summary>The filter area's last row that holds anything (a whole-column area ends there).</summary>
        Friend Function LastRow() As Integer
            Dim used = Sheet.XL.LastRowUsed()
            Return Math.Max(Area.TopRowIndex, Math.Min(Area.BottomRowIndex, If(used Is Nothing, 0, used.RowNumber() - 1)))
        End Function

        Friend Sub Refresh()
            For r = Area.TopRowIndex + 1 To LastRow()
                Dim row = r
                Dim show = Criteria.All(Function(k) k.Value(Sheet.XL.Cell(row + 1, Area.LeftColumnIndex + k.Key + 1)))
                If show Then Sheet.XL.Row(r + 1).Unhide() Else Sheet.XL.Row(r + 1).Hide()
            Next
            Sheet.Book.Touch()
        End Sub
    End Class

    Public Class SheetAutoFilter
        Inherits AutoFilterBase

        Friend Sub New(sheet As Worksheet)
            MyBase.New(sheet)
        End Sub

        ''' <summary>Sets the filter area; its first row is the header.</summary>
        Public Sub Apply(target As Range)
            If Area IsNot Nothing Then Disable()
            Area = target
        End Sub

        Public ReadOnly Property SortState As SortState
            Get
                Return New SortState(Me)
            End Get
        End Property
    End Class

    Public Class AutoFilterColumnCollection
        Private ReadOnly _f As AutoFilterBase

        Friend Sub New(f As AutoFilterBase)
            _f = f
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As AutoFilterColumn
            Get
                Return New AutoFilterColumn(_f, index)
            End Get
        End Property
    End Class

    Public Class AutoFilterColumn
        Private ReadOnly _f As AutoFilterBase
        Private ReadOnly _index As Integer

        Friend Sub New(f As AutoFilterBase, index As Integer)
            _f = f
            _index = index
        End Sub

        ''' <summary>
        ''' operator1 and operator2 are not read, so both criteria are matched as Equal, unlike
        ''' DevExpress, which compares each criterion by its own operator.
        ''' </summary>
        Public Sub ApplyCustomFilter(criteria1 As FilterValue, operator1 As FilterComparisonOperator, criteria2 As FilterValue, operator2 As FilterComparisonOperator, criteriaAnd As Boolean)
            If _f.Area Is Nothing Then Throw New InvalidOperationException("The AutoFilter is not applied.")
            ' Equal is the only operator there is.
            _f.Criteria(_index) = If(criteriaAnd, Function(c As IXLCell) criteria1.Matches(c) AndAlso criteria2.Matches(c),
                                     Function(c As IXLCell) criteria1.Matches(c) OrElse criteria2.Matches(c))
            _f.Refresh()
        End Sub
    End Class
End Namespace
