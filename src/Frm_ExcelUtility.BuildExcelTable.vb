' Frm_ExcelUtility builds the in-memory table that holds one record per row, with columns in a
' fixed order. BuildExcelTable throws away any previous `_resultTable` and adds 96 typed columns:
' 63 Decimal, 2 Integer and 31 String. Each column name comes from
' `Activation.StringDecoder.ReadString`, called with an integer key. Other code that fills or
' reads `_resultTable` by column name or position depends on this order. That code must run after
' this method, because the table is replaced on every call.
Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Defines only the schema and adds no rows, so `_resultTable` has 96 columns and a row count
    ''' of zero when the method returns. Column positions are fixed by the order of the `Add` calls.
    ''' Inserting, removing or moving a line shifts the index of every later column. Any code that
    ''' reads cells by position would then get the wrong field, or hit a conversion error when the
    ''' types no longer line up.
    ''' </summary>
    Private Sub BuildExcelTable()
        ' Any exception, for example a duplicate or failed name lookup, stops the build at that
        ' column. The empty handler then returns quietly. `_resultTable` is left holding the new
        ' table with only the columns added before the failure, and the caller gets no signal.
        Try
            _resultTable = Nothing
            ' A new table is needed on each call. Adding the same names again to the old
            ' `DataTable` would throw `DuplicateNameException` on the first column of a repeat
            ' build.
            _resultTable = New DataTable

            ' `Columns.Add(name, type)` creates the column, appends it at the next index and
            ' returns it. This first column is index 0. The first block is two Decimal columns
            ' (indexes 0 and 1), followed by six String columns (indexes 2 to 7).
            Dim column1 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(53737), GetType(Decimal))
            Dim column2 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(53756), GetType(Decimal))
            ' String columns store whatever text is assigned, with no numeric parsing. A number
            ' written here keeps its original formatting rather than being normalised.
            _resultTable.Columns.Add(Activation.StringDecoder.ReadString(53779), GetType(String))
            Dim column4 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(53792), GetType(String))
            Dim column5 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(53805), GetType(String))
            _resultTable.Columns.Add(Activation.StringDecoder.ReadString(53820), GetType(String))
            Dim column7 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(53843), GetType(String))
            Dim column8 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(53858), GetType(String))

            ' From here the table switches to Decimal. Indexes 8 to 64 (57 columns, ending at the
            ' line that adds index 64) all hold Decimal values. A value assigned to a row cell in
            ' this range is converted to Decimal, and text that cannot be converted fails at
            ' assignment.
            Dim column9 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(53869), GetType(Decimal))
            Dim column10 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(53926), GetType(Decimal))
            Dim column11 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(53977), GetType(Decimal))
            Dim column12 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(54056), GetType(Decimal))

            ' This group starts at index 12. The blank lines only group the calls visually and
            ' have no effect on the schema.
            Dim column13 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(54139), GetType(Decimal))
            Dim column14 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(54250), GetType(Decimal))
            Dim column15 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(54293), GetType(Decimal))
            _resultTable.Columns.Add(Activation.StringDecoder.ReadString(54316), GetType(Decimal))
            Dim column17 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(54363), GetType(Decimal))

            _resultTable.Columns.Add(Activation.StringDecoder.ReadString(54432), GetType(Decimal))
            _resultTable.Columns.Add(Activation.StringDecoder.ReadString(54481), GetType(Decimal))
            Dim column20 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(54544), GetType(Decimal))
            Dim column21 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(54599), GetType(Decimal))
            Dim column22 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(54640), GetType(Decimal))

            ' Index 22 begins this six-column group, which runs through index 27.
            Dim column23 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(54681), GetType(Decimal))
            Dim column24 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(54734), GetType(Decimal))
            Dim column25 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(54761), GetType(Decimal))
            Dim column26 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(54790), GetType(Decimal))
            Dim column27 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(54823), GetType(Decimal))
            _resultTable.Columns.Add(Activation.StringDecoder.ReadString(54868), GetType(Decimal))

            Dim column29 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(54929), GetType(Decimal))
            _resultTable.Columns.Add(Activation.StringDecoder.ReadString(54978), GetType(Decimal))
            Dim column31 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(55011), GetType(Decimal))
            Dim column32 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(55036), GetType(Decimal))
            Dim column33 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(55063), GetType(Decimal))

            ' Index 33 starts here. The column names must all differ, because
            ' `DataColumnCollection` rejects a name that already exists in the table.
            Dim column34 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(55092), GetType(Decimal))
            Dim column35 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(55123), GetType(Decimal))
            Dim column36 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(55156), GetType(Decimal))
            _resultTable.Columns.Add(Activation.StringDecoder.ReadString(55191), GetType(Decimal))
            Dim column38 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(55226), GetType(Decimal))

            Dim column39 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(55263), GetType(Decimal))
            Dim column40 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(55296), GetType(Decimal))
            Dim column41 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(55331), GetType(Decimal))
            Dim column42 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(55356), GetType(Decimal))
            Dim column43 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(55383), GetType(Decimal))
            _resultTable.Columns.Add(Activation.StringDecoder.ReadString(55408), GetType(Decimal))

            ' This eight-column group covers indexes 44 to 51, the largest group in the Decimal
            ' run.
            Dim column45 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(55435), GetType(Decimal))
            Dim column46 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(55460), GetType(Decimal))
            Dim column47 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(55475), GetType(Decimal))
            Dim column48 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(55502), GetType(Decimal))
            Dim column49 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(55531), GetType(Decimal))
            Dim column50 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(55550), GetType(Decimal))
            Dim column51 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(55581), GetType(Decimal))
            _resultTable.Columns.Add(Activation.StringDecoder.ReadString(55632), GetType(Decimal))

            Dim column53 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(55673), GetType(Decimal))
            Dim column54 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(55726), GetType(Decimal))
            Dim column55 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(55777), GetType(Decimal))
            Dim column56 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(55814), GetType(Decimal))
            _resultTable.Columns.Add(Activation.StringDecoder.ReadString(55833), GetType(Decimal))
            ' Index 57 takes its name from key 23733. That key lies outside the ascending run of
            ' keys used by its neighbours, so the name cannot be inferred from position among
            ' them.
            _resultTable.Columns.Add(Activation.StringDecoder.ReadString(23733), GetType(Decimal))

            ' Indexes 58 to 64 finish the long Decimal run. Index 64, added by the last line of
            ' this group, is the final Decimal column before the mixed-type section.
            Dim column59 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(55856), GetType(Decimal))
            Dim column60 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(55865), GetType(Decimal))
            _resultTable.Columns.Add(Activation.StringDecoder.ReadString(55886), GetType(Decimal))
            Dim column62 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(55911), GetType(Decimal))
            _resultTable.Columns.Add(Activation.StringDecoder.ReadString(55944), GetType(Decimal))
            Dim column64 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(55983), GetType(Decimal))
            Dim column65 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(56036), GetType(Decimal))

            ' The mixed block at indexes 65 to 70 is String, String, Integer, String, String,
            ' String.
            Dim column66 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(56055), GetType(String))
            _resultTable.Columns.Add(Activation.StringDecoder.ReadString(56102), GetType(String))
            ' Index 67 is typed Integer. Cells here hold whole numbers within the Int32 range,
            ' unlike the Decimal columns around it.
            Dim column68 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(56169), GetType(Integer))
            Dim column69 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(56204), GetType(String))
            _resultTable.Columns.Add(Activation.StringDecoder.ReadString(56231), GetType(String))
            _resultTable.Columns.Add(Activation.StringDecoder.ReadString(56260), GetType(String))

            ' Indexes 71 to 76 are all String columns.
            Dim column72 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(56287), GetType(String))
            _resultTable.Columns.Add(Activation.StringDecoder.ReadString(56316), GetType(String))
            Dim column74 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(56343), GetType(String))
            Dim column75 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(56372), GetType(String))
            Dim column76 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(56399), GetType(String))
            Dim column77 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(56428), GetType(String))

            ' Index 77 is the second and last Integer column, followed by five String columns at
            ' indexes 78 to 82.
            _resultTable.Columns.Add(Activation.StringDecoder.ReadString(56489), GetType(Integer))
            _resultTable.Columns.Add(Activation.StringDecoder.ReadString(56520), GetType(String))
            _resultTable.Columns.Add(Activation.StringDecoder.ReadString(56543), GetType(String))
            _resultTable.Columns.Add(Activation.StringDecoder.ReadString(56568), GetType(String))
            Dim column82 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(56591), GetType(String))
            Dim column83 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(56616), GetType(String))

            ' Indexes 83 to 89 are seven String columns in a row.
            _resultTable.Columns.Add(Activation.StringDecoder.ReadString(56639), GetType(String))
            _resultTable.Columns.Add(Activation.StringDecoder.ReadString(56664), GetType(String))
            Dim column86 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(56687), GetType(String))
            Dim column87 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(56712), GetType(String))
            Dim column88 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(56789), GetType(String))
            Dim column89 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(56836), GetType(String))
            _resultTable.Columns.Add(Activation.StringDecoder.ReadString(56881), GetType(String))

            ' The schema returns to Decimal for indexes 90 to 93. The Decimal columns are
            ' therefore not all contiguous: they sit at indexes 0 and 1, at 8 through 64, and
            ' again at 90 through 93.
            _resultTable.Columns.Add(Activation.StringDecoder.ReadString(56922), GetType(Decimal))
            Dim column92 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(56971), GetType(Decimal))
            Dim column93 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(57002), GetType(Decimal))
            _resultTable.Columns.Add(Activation.StringDecoder.ReadString(57063), GetType(Decimal))

            ' The last two columns, at indexes 94 and 95, are Strings.
            Dim column95 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(57134), GetType(String))
            ' Index 95 closes the schema. Its key, 53621, is lower than the key of the first
            ' column, so the keys do not follow the column order here either.
            Dim column96 As DataColumn = _resultTable.Columns.Add(Activation.StringDecoder.ReadString(53621), GetType(String))

        Catch ex As Exception
        End Try
    End Sub
End Class
