' Builds a fresh in-memory DataTable schema for the form and stores it in the RecordTable field,
' with 72 typed columns whose names all come at run time from Activation.StringDecoder.ReadString
' using integer keys. The layout is positional: ordinal 0 is Decimal, ordinals 1 through 5 are
' String, and ordinals 6 through 71 are Decimal. BuildDataTable only defines columns and adds no
' rows, so fields of any row added later read DBNull until assigned. The whole body sits in a Try
' with an empty Catch, so a failure part way leaves RecordTable holding only the columns added
' before the error, and the method still returns normally.
Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Every call replaces the previous table and its rows. Calling it again resets RecordTable to
    ''' an empty table with the same schema.
    ''' </summary>
    Private Sub BuildDataTable()
        ' Any exception from ReadString or Columns.Add goes to the empty Catch and is dropped. If
        ' the 30th Add failed, the table would keep 29 columns (ordinals 0 to 28), and a lookup of
        ' ordinal 29 or higher would then throw IndexOutOfRangeException.
        Try
            ' Setting the field to Nothing first means that if the constructor on the next line
            ' threw, RecordTable would end up as Nothing rather than still pointing at the old
            ' table.
            RecordTable = Nothing
            ' A new object is created instead of clearing the old one. Any other reference to the
            ' previous DataTable still sees its old rows and columns until it is pointed at the
            ' new table.
            RecordTable = New DataTable()
            ' Ordinal 0, the only Decimal column before the text block. Columns.Add(name, type)
            ' raises DuplicateNameException when a name is already in the collection, so each key
            ' must decode to a name not used earlier in this sequence.
            RecordTable.Columns.Add(Activation.StringDecoder.ReadString(53737), GetType(Decimal))
            ' Ordinals 1 through 5 are the table's only String columns.
            RecordTable.Columns.Add(Activation.StringDecoder.ReadString(53779), GetType(String))
            Dim Column3 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(53792), GetType(String))
            Dim Column4 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(53805), GetType(String))
            RecordTable.Columns.Add(Activation.StringDecoder.ReadString(53820), GetType(String))
            ' Ordinal 5, the last String column. Every column added after it is Decimal.
            Dim Column6 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(57134), GetType(String))
            ' From ordinal 6 to the end, every column is Decimal. Assigning a value that cannot be
            ' converted to Decimal, such as non-numeric text, makes the DataRow raise
            ' ArgumentException, so values for these columns must be numeric or DBNull.
            Dim Column7 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(67193), GetType(Decimal))
            Dim Column8 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(67218), GetType(Decimal))
            Dim Column9 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(54681), GetType(Decimal))
            Dim Column10 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(54761), GetType(Decimal))
            RecordTable.Columns.Add(Activation.StringDecoder.ReadString(54790), GetType(Decimal))
            Dim Column12 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(67251), GetType(Decimal))
            Dim Column13 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(54929), GetType(Decimal))
            Dim Column14 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(54978), GetType(Decimal))
            Dim Column15 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(67286), GetType(Decimal))
            Dim Column16 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(55011), GetType(Decimal))
            Dim Column17 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(67323), GetType(Decimal))
            Dim Column18 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(55036), GetType(Decimal))
            Dim Column19 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(55063), GetType(Decimal))
            ' Ordinal 19. The numeric suffix on each local name is the column's 1-based position:
            ' the local on the line before holds ordinal 18.
            RecordTable.Columns.Add(Activation.StringDecoder.ReadString(67338), GetType(Decimal))
            Dim Column21 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(55092), GetType(Decimal))
            RecordTable.Columns.Add(Activation.StringDecoder.ReadString(55123), GetType(Decimal))
            Dim Column23 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(67357), GetType(Decimal))
            Dim Column24 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(55156), GetType(Decimal))
            Dim Column25 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(55191), GetType(Decimal))
            Dim Column26 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(67380), GetType(Decimal))
            RecordTable.Columns.Add(Activation.StringDecoder.ReadString(55226), GetType(Decimal))
            Dim Column28 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(55263), GetType(Decimal))
            RecordTable.Columns.Add(Activation.StringDecoder.ReadString(67405), GetType(Decimal))
            RecordTable.Columns.Add(Activation.StringDecoder.ReadString(55296), GetType(Decimal))
            Dim Column31 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(55331), GetType(Decimal))
            Dim Column32 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(67428), GetType(Decimal))
            Dim Column33 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(55356), GetType(Decimal))
            Dim Column34 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(55383), GetType(Decimal))
            Dim Column35 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(67443), GetType(Decimal))
            RecordTable.Columns.Add(Activation.StringDecoder.ReadString(55408), GetType(Decimal))
            Dim Column37 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(55435), GetType(Decimal))
            RecordTable.Columns.Add(Activation.StringDecoder.ReadString(55460), GetType(Decimal))
            RecordTable.Columns.Add(Activation.StringDecoder.ReadString(55475), GetType(Decimal))
            RecordTable.Columns.Add(Activation.StringDecoder.ReadString(67458), GetType(Decimal))
            ' The suffix rule gives ordinal 40 here. Columns added without a local still take a
            ' position, so counting must include every Add call, not just the named ones.
            Dim Column41 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(67487), GetType(Decimal))
            Dim Column42 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(67506), GetType(Decimal))
            Dim Column43 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(67537), GetType(Decimal))
            Dim Column44 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(67564), GetType(Decimal))
            Dim Column45 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(67581), GetType(Decimal))
            Dim Column46 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(67610), GetType(Decimal))
            Dim Column47 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(67637), GetType(Decimal))
            Dim Column48 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(67654), GetType(Decimal))
            RecordTable.Columns.Add(Activation.StringDecoder.ReadString(67683), GetType(Decimal))
            Dim Column50 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(67712), GetType(Decimal))
            RecordTable.Columns.Add(Activation.StringDecoder.ReadString(67731), GetType(Decimal))
            Dim Column52 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(67762), GetType(Decimal))
            Dim Column53 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(67789), GetType(Decimal))
            ' Ordinal 53. This is reached only if all 53 earlier Add calls succeeded, because the
            ' first exception skips every remaining Add.
            RecordTable.Columns.Add(Activation.StringDecoder.ReadString(67806), GetType(Decimal))
            RecordTable.Columns.Add(Activation.StringDecoder.ReadString(67835), GetType(Decimal))
            Dim Column56 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(67864), GetType(Decimal))
            Dim Column57 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(67883), GetType(Decimal))
            RecordTable.Columns.Add(Activation.StringDecoder.ReadString(67914), GetType(Decimal))
            Dim Column59 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(67939), GetType(Decimal))
            Dim Column60 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(67954), GetType(Decimal))
            Dim Column61 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(55581), GetType(Decimal))
            Dim Column62 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(55632), GetType(Decimal))
            Dim Column63 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(55673), GetType(Decimal))
            Dim Column64 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(67981), GetType(Decimal))
            RecordTable.Columns.Add(Activation.StringDecoder.ReadString(55777), GetType(Decimal))
            Dim Column66 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(55814), GetType(Decimal))
            RecordTable.Columns.Add(Activation.StringDecoder.ReadString(55833), GetType(Decimal))
            ' Ordinal 67. Its key lies outside the range of its neighbours, but only the decoded
            ' name matters to Columns.Add, not the key's value.
            Dim Column68 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(23733), GetType(Decimal))
            RecordTable.Columns.Add(Activation.StringDecoder.ReadString(55856), GetType(Decimal))
            Dim Column70 As DataColumn = RecordTable.Columns.Add(Activation.StringDecoder.ReadString(68044), GetType(Decimal))
            RecordTable.Columns.Add(Activation.StringDecoder.ReadString(55865), GetType(Decimal))
            ' Ordinal 71, the last of 72 columns. Appending further columns after this one leaves
            ' all existing ordinals unchanged, while inserting one earlier in the sequence shifts
            ' every later ordinal up by one.
            RecordTable.Columns.Add(Activation.StringDecoder.ReadString(55886), GetType(Decimal))
        Catch ex As Exception
        End Try
    End Sub

End Class
