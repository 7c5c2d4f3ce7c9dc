Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Builds one tab-separated line for each income category whose amount is above zero, and
    ''' returns the lines joined by newlines. cnt is passed by value, so the caller's copy never
    ''' moves. The last serial used is published through LastSerial instead. For example, cnt = 4
    ''' with two positive categories gives lines numbered 5 and 6, with sub-numbers 1 and 2, and
    ''' LastSerial ends at 6.
    ''' </summary>
    Private Function getSalaryData(cnt As Double, id As String, section As String, desc As String, ByRef rowa As DataRow) As String
        Dim dict As New Scripting.FileSystemObject
        ' c is a Double like cnt, and CStr of its whole values prints plain integers, so
        ' sub-numbers appear as "1", "2" and so on. It is raised only after a line is appended, so
        ' at any point it is one more than the number of lines this call has written.
        Dim c As Double
        ' b1 to b9 hold the nine fields of the line being built. Every writing block assigns all
        ' nine before appending, so a skipped block leaves earlier values in them, but none of
        ' those stale values reach the output.
        Dim b1, b2, b3, b4, b5, b6, b7, b8, b9, p As String
        ' Lines collect here in block order. Each appended line ends with Environment.NewLine, the
        ' last one included, so a non-empty result always finishes with a line break, and a caller
        ' splitting on it gets a trailing empty element.
        Dim sb As New System.Text.StringBuilder


        ' c numbers the lines within this one employee and restarts at 1 on every call. cnt, by
        ' contrast, continues the caller's running serial.
        c = 1
        ' Any exception raised in here leaves the function returning Nothing, and the lines
        ' already built are discarded. LastSerial then keeps whatever value it had before this
        ' call.
        Try
            ' From 2018 on, rows use one header code and up to fifteen categories with three
            ' amounts each. Earlier years use another header code, three categories and a single
            ' amount. CDbl throws on non-numeric version text, which ends the method through the
            ' Catch.
            If CDbl(AppStartup.VersionText) >= 2018 Then

                ' The "" & turns DBNull into an empty string, and Val reads only the leading
                ' number, giving 0 for empty or non-numeric text. A missing, zero or negative
                ' amount therefore writes no line and advances neither counter.
                If Val("" & rowa(StringDecoder.ReadString(55011))) > 0 Then
                    ' cnt is raised before it is printed, so the first written line shows the
                    ' incoming value plus one. A call that writes nothing leaves cnt at the
                    ' incoming value.
                    cnt = cnt + 1
                    ' CStr of a whole Double prints no decimal part, so serial 5 appears as "5".
                    b1 = CStr(cnt) + vbTab
                    b2 = StringDecoder.ReadString(84107) + vbTab
                    b3 = id + vbTab
                    ' section gets no tab of its own, unlike its neighbours, so its text sits
                    ' directly before the sub-number. Any separator wanted between them has to be
                    ' part of the section string the caller passes. With section "S" and
                    ' sub-number 1, the two fields read "S1" followed by a tab.
                    b4 = section
                    b5 = CStr(c) + vbTab
                    ' Apart from the amounts, the label is the only field that changes from block
                    ' to block. The label, not the sub-number, identifies the category, because
                    ' sub-numbers shift with which earlier categories were positive.
                    b6 = StringDecoder.ReadString(1123) + vbTab
                    ' And evaluates both operands, so the late-bound property chain on this column
                    ' runs for every written row, even when the version is below 2020. If the
                    ' column value lacks those properties, the exception ends the whole method.
                    If "" & CallByName(CallByName(rowa(StringDecoder.ReadString(57134)), StringDecoder.ReadString(83865), CallType.Get), StringDecoder.ReadString(83881), CallType.Get) = StringDecoder.ReadString(35730) And CDbl(AppStartup.VersionText) >= 2020 Then
                        ' A flagged row from 2020 on still gets its line, serial and sub-number,
                        ' because the category test above uses the real amount. Only the three
                        ' amount fields change to "NA".
                        b7 = "NA" + vbTab
                        b8 = "NA" + vbTab
                        b9 = "NA" + vbTab
                    Else
                        ' These FormatNumber arguments give two decimals, a leading zero, a minus
                        ' sign for negatives and no thousands grouping. For example, 150000
                        ' becomes "150000.00", 0.5 becomes "0.50" and -12 becomes "-12.00".
                        b7 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(55011))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                        ' Only the tested column has been checked. The second and third amounts
                        ' are read unchecked, so they print "0.00" when empty and can print a
                        ' negative figure. For example, a tested amount of 5000 with the others
                        ' blank gives "5000.00", "0.00" and "0.00", each followed by a tab.
                        b8 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(67323))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                        b9 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(55036))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                    End If
                    ' Each line carries the serial, header code, id, section, sub-number, category
                    ' label and three amounts. The three amount fields each end with a tab.
                    sb.Append(b1 + b2 + b3 + b4 + b5 + b6 + b7 + b8 + b9 + p + Environment.NewLine)
                    ' c rises only after the line is stored, so the next category that writes
                    ' takes the next sub-number whatever was skipped in between. If only the first
                    ' and fourth categories are positive, they get sub-numbers 1 and 2.
                    c = c + 1
                End If

                ' The blocks run in a fixed order, and each takes the next serial and sub-number
                ' only when it writes. The order of the blocks is therefore the order of the
                ' output lines, and moving a block renumbers everything after it.
                If Val("" & rowa(StringDecoder.ReadString(55063))) > 0 Then
                    ' Val reads a dot as the decimal point whatever the current culture, and stops
                    ' at the first character it cannot use. So "1,500" reads as 1 and "12abc" as
                    ' 12, and grouped or suffixed amount text still passes this test when its
                    ' leading digits are above zero.
                    cnt = cnt + 1
                    b1 = CStr(cnt) + vbTab
                    b2 = StringDecoder.ReadString(84107) + vbTab
                    b3 = id + vbTab
                    b4 = section
                    b5 = CStr(c) + vbTab
                    b6 = StringDecoder.ReadString(1130) + vbTab
                    ' The operators bind as ("" & value) = code, and then And, so the text
                    ' comparison and the version test are each worked out before being combined.
                    ' Version "2019" takes this branch yet always prints real amounts. "2020" or
                    ' later prints NA whenever the comparison matches. Every block repeats this
                    ' test on the same row.
                    If "" & CallByName(CallByName(rowa(StringDecoder.ReadString(57134)), StringDecoder.ReadString(83865), CallType.Get), StringDecoder.ReadString(83881), CallType.Get) = StringDecoder.ReadString(35730) And CDbl(AppStartup.VersionText) >= 2020 Then
                        b7 = "NA" + vbTab
                        b8 = "NA" + vbTab
                        b9 = "NA" + vbTab

                    Else
                        ' FormatNumber uses the current culture's decimal separator, while Val
                        ' always reads a dot. On a machine whose culture uses a comma, 1234.5
                        ' prints as "1234,50", so the written text and the parsed text use
                        ' different separators.
                        b7 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(55092))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                        b8 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(67338))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                        ' In this block the tested column is printed as the third amount, while
                        ' the first block prints it as the first. The slot the tested amount lands
                        ' in differs from block to block, so keep each block's three columns in
                        ' the order shown.
                        b9 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(55063))), 2, TriState.True, TriState.False, TriState.False) + vbTab

                    End If
                    ' The b variables are joined in numeric order here. Reordering the assignments
                    ' above changes nothing, and only the sequence in this concatenation sets each
                    ' field's column position on the line.
                    sb.Append(b1 + b2 + b3 + b4 + b5 + b6 + b7 + b8 + b9 + p + Environment.NewLine)
                    c = c + 1

                End If

                ' Indexing a DataRow by a name that is not a column of its table throws, which
                ' ends the method through the Catch. In the later-year branch the test column of
                ' every block is read for every row, so all fifteen must exist. The amount and
                ' flag columns are read only when their block writes, so a missing one fails only
                ' on rows where that category is positive.
                If Val("" & rowa(StringDecoder.ReadString(55123))) > 0 Then
                    cnt = cnt + 1
                    b1 = CStr(cnt) + vbTab
                    b2 = StringDecoder.ReadString(84107) + vbTab
                    b3 = id + vbTab
                    b4 = section
                    b5 = CStr(c) + vbTab
                    b6 = StringDecoder.ReadString(1141) + vbTab
                    ' Worked case: cnt = 10, version 2021, the flag comparison matching, and only
                    ' this category and one later category positive. This block writes serial 11,
                    ' sub-number 1 and three NA fields. The later one writes serial 12, sub-number
                    ' 2 and NA fields, and LastSerial ends at 12.
                    If "" & CallByName(CallByName(rowa(StringDecoder.ReadString(57134)), StringDecoder.ReadString(83865), CallType.Get), StringDecoder.ReadString(83881), CallType.Get) = StringDecoder.ReadString(35730) And CDbl(AppStartup.VersionText) >= 2020 Then
                        b7 = "NA" + vbTab
                        b8 = "NA" + vbTab
                        b9 = "NA" + vbTab

                    Else
                        b7 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(55156))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                        b8 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(67357))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                        b9 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(55123))), 2, TriState.True, TriState.False, TriState.False) + vbTab

                    End If
                    sb.Append(b1 + b2 + b3 + b4 + b5 + b6 + b7 + b8 + b9 + p + Environment.NewLine)
                    c = c + 1

                End If


                If Val("" & rowa(StringDecoder.ReadString(55191))) > 0 Then
                    cnt = cnt + 1
                    b1 = CStr(cnt) + vbTab
                    b2 = StringDecoder.ReadString(84107) + vbTab
                    b3 = id + vbTab
                    b4 = section
                    b5 = CStr(c) + vbTab
                    b6 = StringDecoder.ReadString(1158) + vbTab
                    If "" & CallByName(CallByName(rowa(StringDecoder.ReadString(57134)), StringDecoder.ReadString(83865), CallType.Get), StringDecoder.ReadString(83881), CallType.Get) = StringDecoder.ReadString(35730) And CDbl(AppStartup.VersionText) >= 2020 Then
                        b7 = "NA" + vbTab
                        b8 = "NA" + vbTab
                        b9 = "NA" + vbTab

                    Else
                        ' Like the first block, this one prints its tested column in the first
                        ' amount slot. The second, third and fifth blocks print theirs in the
                        ' third slot, so a category's tested amount cannot be found by position
                        ' alone across lines.
                        b7 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(55191))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                        b8 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(67380))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                        b9 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(55226))), 2, TriState.True, TriState.False, TriState.False) + vbTab

                    End If
                    sb.Append(b1 + b2 + b3 + b4 + b5 + b6 + b7 + b8 + b9 + p + Environment.NewLine)
                    c = c + 1
                End If

                If Val("" & rowa(StringDecoder.ReadString(55331))) > 0 Then
                    ' cnt grows in whole steps, so serials stay exact integers and CStr shows no
                    ' fraction, as long as the incoming cnt is whole.
                    cnt = cnt + 1
                    b1 = CStr(cnt) + vbTab
                    b2 = StringDecoder.ReadString(84107) + vbTab
                    b3 = id + vbTab
                    b4 = section
                    b5 = CStr(c) + vbTab
                    b6 = StringDecoder.ReadString(1194) + vbTab
                    If "" & CallByName(CallByName(rowa(StringDecoder.ReadString(57134)), StringDecoder.ReadString(83865), CallType.Get), StringDecoder.ReadString(83881), CallType.Get) = StringDecoder.ReadString(35730) And CDbl(AppStartup.VersionText) >= 2020 Then
                        b7 = "NA" + vbTab
                        b8 = "NA" + vbTab
                        b9 = "NA" + vbTab

                    Else
                        b7 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(55356))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                        b8 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(67428))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                        b9 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(55331))), 2, TriState.True, TriState.False, TriState.False) + vbTab

                    End If

                    sb.Append(b1 + b2 + b3 + b4 + b5 + b6 + b7 + b8 + b9 + p + Environment.NewLine)
                    c = c + 1
                End If

                If Val("" & rowa(StringDecoder.ReadString(55383))) > 0 Then
                    cnt = cnt + 1
                    b1 = CStr(cnt) + vbTab
                    b2 = StringDecoder.ReadString(84107) + vbTab
                    b3 = id + vbTab
                    b4 = section
                    b5 = CStr(c) + vbTab
                    b6 = StringDecoder.ReadString(1201) + vbTab
                    If "" & CallByName(CallByName(rowa(StringDecoder.ReadString(57134)), StringDecoder.ReadString(83865), CallType.Get), StringDecoder.ReadString(83881), CallType.Get) = StringDecoder.ReadString(35730) And CDbl(AppStartup.VersionText) >= 2020 Then
                        b7 = "NA" + vbTab
                        b8 = "NA" + vbTab
                        b9 = "NA" + vbTab
                    Else
                        b7 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(55408))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                        b8 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(67443))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                        b9 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(55383))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                    End If

                    sb.Append(b1 + b2 + b3 + b4 + b5 + b6 + b7 + b8 + b9 + p + Environment.NewLine)
                    c = c + 1
                End If

                If Val("" & rowa(StringDecoder.ReadString(55435))) > 0 Then
                    cnt = cnt + 1
                    b1 = CStr(cnt) + vbTab
                    b2 = StringDecoder.ReadString(84107) + vbTab
                    b3 = id + vbTab
                    b4 = section
                    b5 = CStr(c) + vbTab
                    b6 = StringDecoder.ReadString(1208) + vbTab
                    If "" & CallByName(CallByName(rowa(StringDecoder.ReadString(57134)), StringDecoder.ReadString(83865), CallType.Get), StringDecoder.ReadString(83881), CallType.Get) = StringDecoder.ReadString(35730) And CDbl(AppStartup.VersionText) >= 2020 Then
                        b7 = "NA" + vbTab
                        b8 = "NA" + vbTab
                        b9 = "NA" + vbTab
                    Else
                        b7 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(55475))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                        b8 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(55460))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                        b9 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(55435))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                    End If
                    sb.Append(b1 + b2 + b3 + b4 + b5 + b6 + b7 + b8 + b9 + p + Environment.NewLine)
                    c = c + 1
                End If

                ' This block has the same shape as those above. Only the tested column, the label
                ' code and the three amount columns change. Adding a category means copying a
                ' whole block with all four of those, and placing it where its line should fall,
                ' since position sets its serial.
                If Val("" & rowa(StringDecoder.ReadString(67458))) > 0 Then
                    cnt = cnt + 1
                    b1 = CStr(cnt) + vbTab
                    b2 = StringDecoder.ReadString(84107) + vbTab
                    b3 = id + vbTab
                    b4 = section
                    b5 = CStr(c) + vbTab
                    b6 = StringDecoder.ReadString(84114) + vbTab
                    If "" & CallByName(CallByName(rowa(StringDecoder.ReadString(57134)), StringDecoder.ReadString(83865), CallType.Get), StringDecoder.ReadString(83881), CallType.Get) = StringDecoder.ReadString(35730) And CDbl(AppStartup.VersionText) >= 2020 Then
                        b7 = "NA" + vbTab
                        b8 = "NA" + vbTab
                        b9 = "NA" + vbTab
                    Else
                        b7 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(67506))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                        b8 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(67487))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                        b9 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(67458))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                    End If
                    sb.Append(b1 + b2 + b3 + b4 + b5 + b6 + b7 + b8 + b9 + p + Environment.NewLine)
                    c = c + 1
                End If

                If Val("" & rowa(StringDecoder.ReadString(67537))) > 0 Then
                    cnt = cnt + 1
                    b1 = CStr(cnt) + vbTab
                    b2 = StringDecoder.ReadString(84107) + vbTab
                    b3 = id + vbTab
                    b4 = section
                    b5 = CStr(c) + vbTab
                    b6 = StringDecoder.ReadString(84125) + vbTab
                    If "" & CallByName(CallByName(rowa(StringDecoder.ReadString(57134)), StringDecoder.ReadString(83865), CallType.Get), StringDecoder.ReadString(83881), CallType.Get) = StringDecoder.ReadString(35730) And CDbl(AppStartup.VersionText) >= 2020 Then
                        b7 = "NA" + vbTab
                        b8 = "NA" + vbTab
                        b9 = "NA" + vbTab
                    Else
                        b7 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(67537))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                        b8 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(67564))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                        b9 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(67537))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                    End If
                    sb.Append(b1 + b2 + b3 + b4 + b5 + b6 + b7 + b8 + b9 + p + Environment.NewLine)
                    c = c + 1
                End If

                If Val("" & rowa(StringDecoder.ReadString(67610))) > 0 Then
                    cnt = cnt + 1
                    b1 = CStr(cnt) + vbTab
                    b2 = StringDecoder.ReadString(84107) + vbTab
                    b3 = id + vbTab
                    b4 = section
                    b5 = CStr(c) + vbTab
                    b6 = StringDecoder.ReadString(84134) + vbTab
                    If "" & CallByName(CallByName(rowa(StringDecoder.ReadString(57134)), StringDecoder.ReadString(83865), CallType.Get), StringDecoder.ReadString(83881), CallType.Get) = StringDecoder.ReadString(35730) And CDbl(AppStartup.VersionText) >= 2020 Then
                        b7 = "NA" + vbTab
                        b8 = "NA" + vbTab
                        b9 = "NA" + vbTab
                    Else
                        b7 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(67654))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                        b8 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(67637))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                        b9 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(67610))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                    End If
                    sb.Append(b1 + b2 + b3 + b4 + b5 + b6 + b7 + b8 + b9 + p + Environment.NewLine)
                    c = c + 1
                End If

                If Val("" & rowa(StringDecoder.ReadString(67683))) > 0 Then
                    cnt = cnt + 1
                    b1 = CStr(cnt) + vbTab
                    b2 = StringDecoder.ReadString(84107) + vbTab
                    b3 = id + vbTab
                    b4 = section
                    b5 = CStr(c) + vbTab
                    b6 = StringDecoder.ReadString(84143) + vbTab
                    If "" & CallByName(CallByName(rowa(StringDecoder.ReadString(57134)), StringDecoder.ReadString(83865), CallType.Get), StringDecoder.ReadString(83881), CallType.Get) = StringDecoder.ReadString(35730) And CDbl(AppStartup.VersionText) >= 2020 Then
                        b7 = "NA" + vbTab
                        b8 = "NA" + vbTab
                        b9 = "NA" + vbTab
                    Else
                        b7 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(67731))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                        b8 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(67712))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                        b9 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(67683))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                    End If
                    sb.Append(b1 + b2 + b3 + b4 + b5 + b6 + b7 + b8 + b9 + p + Environment.NewLine)
                    c = c + 1
                End If

                If Val("" & rowa(StringDecoder.ReadString(67762))) > 0 Then
                    cnt = cnt + 1
                    b1 = CStr(cnt) + vbTab
                    b2 = StringDecoder.ReadString(84107) + vbTab
                    b3 = id + vbTab
                    b4 = section
                    b5 = CStr(c) + vbTab
                    b6 = StringDecoder.ReadString(84154) + vbTab
                    If "" & CallByName(CallByName(rowa(StringDecoder.ReadString(57134)), StringDecoder.ReadString(83865), CallType.Get), StringDecoder.ReadString(83881), CallType.Get) = StringDecoder.ReadString(35730) And CDbl(AppStartup.VersionText) >= 2020 Then
                        b7 = "NA" + vbTab
                        b8 = "NA" + vbTab
                        b9 = "NA" + vbTab
                    Else
                        b7 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(67806))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                        b8 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(67789))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                        b9 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(67762))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                    End If
                    sb.Append(b1 + b2 + b3 + b4 + b5 + b6 + b7 + b8 + b9 + p + Environment.NewLine)
                    c = c + 1
                End If

                If Val("" & rowa(StringDecoder.ReadString(67835))) > 0 Then
                    cnt = cnt + 1
                    b1 = CStr(cnt) + vbTab
                    b2 = StringDecoder.ReadString(84107) + vbTab
                    b3 = id + vbTab
                    b4 = section
                    b5 = CStr(c) + vbTab
                    b6 = StringDecoder.ReadString(84163) + vbTab
                    If "" & CallByName(CallByName(rowa(StringDecoder.ReadString(57134)), StringDecoder.ReadString(83865), CallType.Get), StringDecoder.ReadString(83881), CallType.Get) = StringDecoder.ReadString(35730) And CDbl(AppStartup.VersionText) >= 2020 Then
                        b7 = "NA" + vbTab
                        b8 = "NA" + vbTab
                        b9 = "NA" + vbTab
                    Else
                        b7 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(67883))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                        b8 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(67864))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                        b9 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(67835))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                    End If
                    sb.Append(b1 + b2 + b3 + b4 + b5 + b6 + b7 + b8 + b9 + p + Environment.NewLine)
                    c = c + 1
                End If

                If Val("" & rowa(StringDecoder.ReadString(67914))) > 0 Then
                    cnt = cnt + 1
                    b1 = CStr(cnt) + vbTab
                    b2 = StringDecoder.ReadString(84107) + vbTab
                    b3 = id + vbTab
                    b4 = section
                    b5 = CStr(c) + vbTab
                    b6 = StringDecoder.ReadString(84174) + vbTab
                    If "" & CallByName(CallByName(rowa(StringDecoder.ReadString(57134)), StringDecoder.ReadString(83865), CallType.Get), StringDecoder.ReadString(83881), CallType.Get) = StringDecoder.ReadString(35730) And CDbl(AppStartup.VersionText) >= 2020 Then
                        b7 = "NA" + vbTab
                        b8 = "NA" + vbTab
                        b9 = "NA" + vbTab
                    Else
                        b7 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(67954))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                        b8 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(67939))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                        b9 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(67914))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                    End If
                    sb.Append(b1 + b2 + b3 + b4 + b5 + b6 + b7 + b8 + b9 + p + Environment.NewLine)
                    c = c + 1
                End If

                ' This category is checked last. When it is positive, its line carries the highest
                ' serial of the call, and its sub-number equals the number of lines written.
                If Val("" & rowa(StringDecoder.ReadString(55581))) > 0 Then
                    cnt = cnt + 1
                    b1 = CStr(cnt) + vbTab
                    b2 = StringDecoder.ReadString(84107) + vbTab
                    b3 = id + vbTab
                    b4 = section
                    b5 = CStr(c) + vbTab
                    b6 = StringDecoder.ReadString(1110) + vbTab
                    If "" & CallByName(CallByName(rowa(StringDecoder.ReadString(57134)), StringDecoder.ReadString(83865), CallType.Get), StringDecoder.ReadString(83881), CallType.Get) = StringDecoder.ReadString(35730) And CDbl(AppStartup.VersionText) >= 2020 Then
                        b7 = "NA" + vbTab
                        b8 = "NA" + vbTab
                        b9 = "NA" + vbTab
                    Else
                        b7 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(55673))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                        ' The last category prints its tested amount in the middle column. It also
                        ' uses the same label code as the third pre-2018 category.
                        b8 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(55581))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                        b9 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(55632))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                    End If
                    sb.Append(b1 + b2 + b3 + b4 + b5 + b6 + b7 + b8 + b9 + p + Environment.NewLine)
                    c = c + 1
                End If

                ' This assignment comes just before the later-year branch ends. cnt is not changed
                ' again before the common assignment below, so both write the same final serial.
                LastSerial = cnt

            Else

                ' Before 2018 the same amount column is both tested and printed, so the printed
                ' figure is always above zero.
                If Val("" & rowa(StringDecoder.ReadString(57351))) > 0 Then
                    ' Only three categories are checked in this branch. An earlier-year row
                    ' therefore adds at most three lines and advances cnt by at most three.
                    cnt = cnt + 1
                    b1 = CStr(cnt) + vbTab
                    b2 = StringDecoder.ReadString(1070) + vbTab
                    b3 = id + vbTab
                    b4 = section
                    b5 = CStr(c) + vbTab
                    b6 = StringDecoder.ReadString(1077) + vbTab
                    ' No flag test happens on this path, so the late-bound column used for NA is
                    ' never read for earlier years and cannot end the method here. Amounts are
                    ' always printed as numbers.
                    b7 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(57351))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                    ' The two empty tab-terminated fields keep the column count of a pre-2018 line
                    ' equal to that of a later-year line.
                    b8 = "" + vbTab
                    ' With both fields empty, a line ends with the amount followed by three tabs.
                    ' For example, "1200.00" is followed by three tabs and then the line break.
                    b9 = "" + vbTab
                    sb.Append(b1 + b2 + b3 + b4 + b5 + b6 + b7 + b8 + b9 + p + Environment.NewLine)
                    c = c + 1
                End If

                If Val("" & rowa(StringDecoder.ReadString(57368))) > 0 Then
                    cnt = cnt + 1
                    b1 = CStr(cnt) + vbTab
                    b2 = StringDecoder.ReadString(1070) + vbTab
                    b3 = id + vbTab
                    b4 = section
                    b5 = CStr(c) + vbTab
                    b6 = StringDecoder.ReadString(1088) + vbTab
                    b7 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(57368))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                    b8 = "" + vbTab
                    b9 = "" + vbTab
                    sb.Append(b1 + b2 + b3 + b4 + b5 + b6 + b7 + b8 + b9 + p + Environment.NewLine)
                    c = c + 1
                End If

                ' Trace: with cnt = 0 and all three categories positive, the lines get serials 1,
                ' 2 and 3 with sub-numbers 1, 2 and 3. If only this third category is positive,
                ' its line becomes serial 1, sub-number 1.
                If Val("" & rowa(StringDecoder.ReadString(57385))) > 0 Then
                    cnt = cnt + 1
                    b1 = CStr(cnt) + vbTab
                    b2 = StringDecoder.ReadString(1070) + vbTab
                    b3 = id + vbTab
                    b4 = section
                    b5 = CStr(c) + vbTab
                    b6 = StringDecoder.ReadString(1110) + vbTab
                    b7 = FormatNumber(Val("" & rowa(StringDecoder.ReadString(57385))), 2, TriState.True, TriState.False, TriState.False) + vbTab
                    b8 = "" + vbTab
                    b9 = "" + vbTab
                    sb.Append(b1 + b2 + b3 + b4 + b5 + b6 + b7 + b8 + b9 + p + Environment.NewLine)
                    c = c + 1
                End If

            End If

            ' LastSerial holds the last serial written. It equals the incoming cnt when no
            ' category was positive. It is set here for both year branches.
            LastSerial = cnt
            ' When no category qualifies, the result is an empty string, not Nothing.
            getSalaryData = sb.ToString

        Catch ex As Exception

        End Try
    End Function


End Class
