' Builds the form's result table from scratch. BuildResultTable drops whatever _resultTable held,
' creates a new DataTable and appends 66 typed columns in a fixed order. Each header is fetched
' from Global.Activation.StringDecoder.ReadString by integer key. Most columns are Decimal or
' String, and two are Integer. Because columns are appended, each one's ordinal equals its place
' in this sequence, so any code that reads or fills the table by index depends on that order.
' Calling the method again leaves earlier rows behind with the old table instance.
Partial Public Class Frm_ExcelUtility
    Inherits Form

    Private Sub BuildResultTable()
        ' If any Add throws, the remaining columns are never added, and the exception is caught
        ' and discarded. The caller gets no signal, and _resultTable keeps only the columns added
        ' up to that point. For example, a header name repeated by ReadString makes Add raise
        ' DuplicateNameException.
        Try
            _resultTable = Nothing
            ' Replaces the field with a new, empty table. Any other reference to the previous
            ' table still points at the old instance with its rows.
            _resultTable = New DataTable
            ' Headers come from ReadString by integer key rather than literals. The first two
            ' columns, ordinals 0 and 1, hold Decimal values. Like every column here, they accept
            ' DBNull, because AllowDBNull is left at its default.
            Dim dcColumn1 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(53737), GetType(Decimal))
            Dim dcColumn2 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(53756), GetType(Decimal))
            ' Starts a run of six String columns, ordinals 2 through 7.
            Dim dcColumn3 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(53779), GetType(String))
            Dim dcColumn4 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(53792), GetType(String))
            Dim dcColumn5 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(53805), GetType(String))
            Dim dcColumn6 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(53820), GetType(String))
            Dim dcColumn7 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(53843), GetType(String))
            Dim dcColumn8 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(53858), GetType(String))
            ' Starts the longest run, 27 Decimal columns with ordinals 8 through 34. Assigning the
            ' string "12.5" to one of them stores 12.5, while text that cannot convert to Decimal
            ' makes the row assignment throw ArgumentException.
            Dim dcColumn9 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(57179), GetType(Decimal))
            Dim dcColumn10 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(57232), GetType(Decimal))
            ' Adding a column without keeping the returned DataColumn still creates it. This one
            ' sits at ordinal 10 and is reachable by name or index like the others.
            _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(54293), GetType(Decimal))
            Dim dcColumn12 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(54734), GetType(Decimal))
            Dim dcColumn13 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(54761), GetType(Decimal))
            _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(54681), GetType(Decimal))
            Dim dcColumn15 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(54790), GetType(Decimal))
            _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(57301), GetType(Decimal))
            Dim dcColumn17 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(57328), GetType(Decimal))
            Dim dcColumn18 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(54978), GetType(Decimal))
            Dim dcColumn19 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(53926), GetType(Decimal))
            Dim dcColumn20 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(53977), GetType(Decimal))
            Dim dcColumn21 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(57351), GetType(Decimal))
            Dim dcColumn22 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(57368), GetType(Decimal))
            Dim dcColumn23 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(57385), GetType(Decimal))
            Dim dcColumn24 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(57414), GetType(Decimal))
            Dim dcColumn25 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(57443), GetType(Decimal))
            Dim dcColumn26 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(55814), GetType(Decimal))
            ' Last column of the Decimal run, at ordinal 34. Its header key lies far outside the
            ' range used by its neighbours, but its place in the sequence is what fixes the
            ' ordinal.
            _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(23733), GetType(Decimal))
            Dim dcColumn28 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(55856), GetType(Decimal))
            Dim dcColumn29 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(55865), GetType(Decimal))
            Dim dcColumn30 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(55886), GetType(Decimal))
            Dim dcColumn31 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(55911), GetType(Decimal))
            _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(23811), GetType(Decimal))
            _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(57460), GetType(Decimal))
            Dim dcColumn34 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(57529), GetType(Decimal))
            _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(56036), GetType(Decimal))
            ' Ordinal 35 is a String column that breaks the numeric run. It is followed by a
            ' Decimal at 36 and a String at 37.
            Dim dcColumn36 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(57590), GetType(String))
            Dim dcColumn37 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(57657), GetType(Decimal))
            _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(56102), GetType(String))
            ' Ordinal 38 is the first Integer column. Values written to it must convert to Int32,
            ' so a number outside that range fails on assignment.
            Dim dcColumn39 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(56169), GetType(Integer))
            ' Starts nine String columns, ordinals 39 through 47.
            Dim dcColumn40 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(56204), GetType(String))
            Dim dcColumn41 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(56231), GetType(String))
            Dim dcColumn42 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(56260), GetType(String))
            Dim dcColumn43 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(56287), GetType(String))
            Dim dcColumn44 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(56316), GetType(String))
            Dim dcColumn45 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(56343), GetType(String))
            Dim dcColumn46 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(56372), GetType(String))
            Dim dcColumn47 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(56399), GetType(String))
            _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(56428), GetType(String))
            ' Ordinal 48 is the second and last Integer column. It is followed by twelve String
            ' columns at ordinals 49 through 60.
            Dim dcColumn49 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(56489), GetType(Integer))
            Dim dcColumn50 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(56520), GetType(String))
            Dim dcColumn51 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(56543), GetType(String))
            _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(56568), GetType(String))
            Dim dcColumn53 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(56591), GetType(String))
            Dim dcColumn54 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(56616), GetType(String))
            Dim dcColumn55 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(56639), GetType(String))
            Dim dcColumn56 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(56664), GetType(String))
            Dim dcColumn57 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(56687), GetType(String))
            Dim dcColumn58 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(56712), GetType(String))
            Dim dcColumn59 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(56789), GetType(String))
            Dim dcColumn60 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(56836), GetType(String))
            Dim dcColumn61 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(56881), GetType(String))
            ' Starts the final four Decimal columns, ordinals 61 through 64.
            Dim dcColumn62 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(56922), GetType(Decimal))
            Dim dcColumn63 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(56971), GetType(Decimal))
            Dim dcColumn64 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(57002), GetType(Decimal))
            _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(57063), GetType(Decimal))
            ' Last column, a String at ordinal 65. When every Add succeeds, Columns.Count is 66.
            Dim dcColumn66 As DataColumn = _resultTable.Columns.Add(Global.Activation.StringDecoder.ReadString(53621), GetType(String))
        Catch ex As Exception
        End Try
    End Sub
End Class
