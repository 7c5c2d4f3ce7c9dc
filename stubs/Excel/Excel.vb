' Stand-in for Microsoft.Office.Interop.Excel (Excel automation through COM). No Excel here:
' each Workbook is a real .xlsx/.xlsm file loaded and saved with ClosedXML.
Imports ClosedXML.Excel

Namespace Microsoft.Office.Interop.Excel

    Public Enum XlSheetVisibility
        xlSheetVisible = -1
        xlSheetHidden = 0
        xlSheetVeryHidden = 2
    End Enum

    ''' <summary>Declared by the program; nothing reads it.</summary>
    Public Interface DataTable
    End Interface

    Public Class Application
        Public Property DisplayAlerts As Boolean = True
        Public ReadOnly Property Workbooks As Workbooks
        Public Sub New()
            Workbooks = New Workbooks(Me)
        End Sub
        ''' <summary>Ends Excel: its workbooks close unsaved.</summary>
        Public Sub Quit()
            ' No one is asked here: the workbooks close unsaved even when DisplayAlerts is True.
            ' Excel in that case asks whether to save each changed workbook.
            CloseAll()
        End Sub
        ''' <summary>Closes, unsaved, the workbooks opened through this Application.</summary>
        Friend Sub CloseAll()
            For Each wb In Workbook.OpenBooks.Values.Where(Function(w) w.Application Is Me).ToList()
                wb.Close()
            Next
        End Sub
    End Class

    Public Class Workbooks
        Private ReadOnly _app As Application
        Friend Sub New(app As Application)
            _app = app
        End Sub
        Public Function Open(Filename As String) As Workbook
            Return Workbook.Load(Filename, _app)
        End Function
    End Class

    Public Class Workbook
        Friend Shared ReadOnly OpenBooks As New Dictionary(Of String, Workbook)(StringComparer.OrdinalIgnoreCase)
        Friend Book As XLWorkbook
        Private _path As String
        Public ReadOnly Property Application As Application
        Public ReadOnly Property Sheets As Sheets

        Private Sub New(path As String, app As Application)
            _path = path
            Application = app
            ' ClosedXML reads from its source stream again when saving, so the bytes stay in memory.
            Book = New XLWorkbook(New IO.MemoryStream(IO.File.ReadAllBytes(path)))
            Sheets = New Sheets(Me)
        End Sub

        ''' <summary>Opens the file, or gives the copy already open (as Excel binds to an open workbook).</summary>
        Friend Shared Function Load(path As String, app As Application) As Workbook
            Dim full = IO.Path.GetFullPath(path)
            Dim wb As Workbook = Nothing
            If Not OpenBooks.TryGetValue(full, wb) Then
                ' A missing file gives a FileNotFoundException here. Excel raises a COMException
                ' instead.
                If Not IO.File.Exists(full) Then Throw New IO.FileNotFoundException("'" & path & "' could not be found.", path)
                wb = New Workbook(full, If(app, New Application()))
                OpenBooks(full) = wb
            End If
            Return wb
        End Function

        Public Sub Unprotect(Optional Password As Object = Nothing)
            If Book.IsProtected Then Book.Unprotect(CStr(Password))
        End Sub

        Public Sub Save()
            WriteTo(_path)
        End Sub

        Public Sub SaveAs(Optional Filename As Object = Nothing, Optional FileFormat As Object = Nothing, Optional Password As Object = Nothing,
                          Optional WriteResPassword As Object = Nothing, Optional ReadOnlyRecommended As Object = Nothing, Optional CreateBackup As Object = Nothing,
                          Optional AccessMode As Object = Nothing, Optional ConflictResolution As Object = Nothing, Optional AddToMru As Object = Nothing,
                          Optional TextCodepage As Object = Nothing, Optional TextVisualLayout As Object = Nothing, Optional Local As Object = Nothing)
            ' Only Filename is used. FileFormat, Password and the other arguments are ignored, so
            ' the file gets whatever ClosedXML writes, not the format Excel would have been asked
            ' for.
            Dim target = IO.Path.GetFullPath(CStr(Filename))
            If IO.File.Exists(target) AndAlso Application.DisplayAlerts AndAlso
               MessageBox.Show("A file named '" & target & "' already exists in this location. Do you want to replace it?", "Microsoft Excel", MessageBoxButtons.YesNo) <> DialogResult.Yes Then
                Throw New Global.System.Runtime.InteropServices.COMException("SaveAs method of Workbook class failed")
            End If
            WriteTo(target)
            OpenBooks.Remove(_path)
            _path = target
            OpenBooks(_path) = Me
        End Sub

        Private Sub WriteTo(path As String)
            Using ms As New IO.MemoryStream()
                Book.SaveAs(ms)
                IO.File.WriteAllBytes(path, ms.ToArray())
            End Using
        End Sub

        ''' <summary>Closes, saving first only when SaveChanges is True.</summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing)
            ' When SaveChanges is left out, the workbook closes unsaved without asking. Excel in
            ' that case asks the user about unsaved changes.
            If SaveChanges IsNot Nothing AndAlso CBool(SaveChanges) Then Save()
            OpenBooks.Remove(_path)
            Book.Dispose()
        End Sub
    End Class

    Public Class Sheets
        Private ReadOnly _wb As Workbook
        Friend Sub New(wb As Workbook)
            _wb = wb
        End Sub
        ''' <summary>Index is 1-based position or sheet name.</summary>
        Default Public ReadOnly Property Item(Index As Object) As Worksheet
            Get
                Dim ws As IXLWorksheet
                If TypeOf Index Is String Then ws = _wb.Book.Worksheet(CStr(Index)) Else ws = _wb.Book.Worksheet(CInt(Index))
                Return New Worksheet(ws)
            End Get
        End Property
    End Class

    Public Class Worksheet
        Friend ReadOnly Sheet As IXLWorksheet
        Friend Sub New(ws As IXLWorksheet)
            Sheet = ws
        End Sub

        Public Property Name As String
            Get
                Return Sheet.Name
            End Get
            Set(value As String)
                Sheet.Name = value
            End Set
        End Property

        Public Property Visible As XlSheetVisibility
            Get
                Select Case Sheet.Visibility
                    Case XLWorksheetVisibility.Visible
                        Return XlSheetVisibility.xlSheetVisible
                    Case XLWorksheetVisibility.Hidden
                        Return XlSheetVisibility.xlSheetHidden
                    Case Else
                        Return XlSheetVisibility.xlSheetVeryHidden
                End Select
            End Get
            Set(value As XlSheetVisibility)
                If value <> XlSheetVisibility.xlSheetVisible AndAlso Not Sheet.Workbook.Worksheets.Any(Function(s) s.Visibility = XLWorksheetVisibility.Visible AndAlso s IsNot Sheet) Then
                    Throw New Global.System.Runtime.InteropServices.COMException("Unable to set the Visible property of the Worksheet class")
                End If
                Sheet.Visibility = If(value = XlSheetVisibility.xlSheetVisible, XLWorksheetVisibility.Visible,
                                      If(value = XlSheetVisibility.xlSheetHidden, XLWorksheetVisibility.Hidden, XLWorksheetVisibility.VeryHidden))
            End Set
        End Property

        Public Sub Activate()
            For Each s In Sheet.Workbook.Worksheets
                s.TabActive = False
                s.TabSelected = False
            Next
            Sheet.SetTabActive()
            Sheet.TabSelected = True
        End Sub

        Public Sub Protect(Optional Password As Object = Nothing, Optional DrawingObjects As Object = Nothing, Optional Contents As Object = Nothing,
                           Optional Scenarios As Object = Nothing, Optional UserInterfaceOnly As Object = Nothing, Optional AllowFormattingCells As Object = Nothing,
                           Optional AllowFormattingColumns As Object = Nothing, Optional AllowFormattingRows As Object = Nothing, Optional AllowInsertingColumns As Object = Nothing,
                           Optional AllowInsertingRows As Object = Nothing, Optional AllowInsertingHyperlinks As Object = Nothing, Optional AllowDeletingColumns As Object = Nothing,
                           Optional AllowDeletingRows As Object = Nothing, Optional AllowSorting As Object = Nothing, Optional AllowFiltering As Object = Nothing,
                           Optional AllowUsingPivotTables As Object = Nothing)
            If Sheet.IsProtected Then Sheet.Unprotect(CStr(Password))
            ' Only Password is used. The Allow arguments, UserInterfaceOnly and the other options
            ' are ignored, though Excel applies them.
            Sheet.Protect(CStr(Password))
        End Sub

        Public Sub Unprotect(Optional Password As Object = Nothing)
            If Sheet.IsProtected Then Sheet.Unprotect(CStr(Password))
        End Sub

        ''' <summary>All cells; index it as Cells(row, column), 1-based.</summary>
        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Sheet.Range(1, 1, XLHelper.MaxRowNumber, XLHelper.MaxColumnNumber))
            End Get
        End Property

        Public Function Range(Cell1 As Object) As Range
            Return New Range(Sheet.Range(CStr(Cell1)))
        End Function

        Public ReadOnly Property UsedRange As Range
            Get
                Dim r = Sheet.RangeUsed()
                Return New Range(If(r, Sheet.Range(1, 1, 1, 1)))
            End Get
        End Property
    End Class

    Public Class Range
        Friend ReadOnly Rng As IXLRange
        Friend Sub New(r As IXLRange)
            Rng = r
        End Sub

        ''' <summary>Item(row, column) relative to the range, 1-based; Item("B2") an address inside it.
        ''' Setting it sets the cell's value, as the COM default property does.</summary>
        Default Public Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Object
            Get
                Return New Range(Locate(RowIndex, ColumnIndex))
            End Get
            Set(value As Object)
                Dim v As Object = If(TypeOf value Is Range, DirectCast(value, Range).Value, value)
                Call New Range(Locate(RowIndex, ColumnIndex)).SetValue(v)
            End Set
        End Property

        Private Function Locate(RowIndex As Object, ColumnIndex As Object) As IXLRange
            If ColumnIndex Is Nothing Then Return Rng.Range(CStr(RowIndex))
            Return Rng.Cell(CInt(RowIndex), CInt(ColumnIndex)).AsRange()
        End Function

        ''' <summary>The first cell's value (Nothing when empty); setting it fills every cell.</summary>
        Public Property Value As Object
            Get
                Dim c = Rng.FirstCell()
                ' Only the first cell's value comes back, even for a range of several cells. Excel
                ' gives a two-dimensional array for such a range.
                Return If(c.IsEmpty(), Nothing, c.Value)
            End Get
            Set(value As Object)
                SetValue(value)
            End Set
        End Property

        Private Sub SetValue(v As Object)
            For Each c In Rng.Cells(False)
                If v Is Nothing OrElse TypeOf v Is DBNull Then
                    c.Clear(XLClearOptions.Contents)
                ElseIf TypeOf v Is String AndAlso CStr(v).StartsWith("=") Then
                    c.FormulaA1 = CStr(v).Substring(1)
                Else
                    c.Value = v
                End If
            Next
        End Sub

        Public ReadOnly Property Rows As Range
            Get
                Return Me
            End Get
        End Property

        ''' <summary>Number of rows when reached through Rows, as the callers use it.</summary>
        Public ReadOnly Property Count As Integer
            Get
                ' This counts rows for any range. Excel's Range.Count counts cells, and only
                ' Rows.Count counts rows.
                Return Rng.RowCount()
            End Get
        End Property

        Public ReadOnly Property Interior As Interior
            Get
                Return New Interior(Rng)
            End Get
        End Property

        ''' <summary>Copies values, formulas and formats to the destination's top-left cell.</summary>
        Public Sub Copy(Optional Destination As Object = Nothing)
            ' When Destination is left out, this fails with a NullReferenceException. Excel in
            ' that case copies the range to the clipboard.
            Dim dest = DirectCast(Destination, Range).Rng.FirstCell()
            dest.Value = Rng
        End Sub
    End Class

    Public Class Interior
        Private ReadOnly _rng As IXLRange
        Friend Sub New(r As IXLRange)
            _rng = r
        End Sub
        ''' <summary>An OLE colour (&amp;HBBGGRR) or a System.Drawing.Color.</summary>
        Public WriteOnly Property Color As Object
            Set(value As Object)
                Dim c As Drawing.Color
                If TypeOf value Is Drawing.Color Then c = DirectCast(value, Drawing.Color) Else c = ColorTranslator.FromOle(CInt(value))
                _rng.Style.Fill.BackgroundColor = XLColor.FromColor(c)
            End Set
        End Property
    End Class
End Namespace
