' Turns one data row of quantity columns into text lines, writing one line for each checked column
' whose value is above zero. BuildReportText takes a running serial from the caller and raises it
' once for each line it writes. It stores the final serial in the shared LastSerial field, so the
' caller can continue numbering with the next row. A separate counter numbers the lines within
' this row, starting at 1. AppStartup.VersionText decides which columns are checked and how many
' quantity fields each line carries.
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.Export
Imports Activation
Imports Activation.AppStartup
Imports Activation.TextHelper


Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Each line joins vv1 through vv10 and then a newline, in this order: the serial, the literal
    ''' IG, nrcdno, vouctype, the in-row counter, a sixth field, then up to three formatted
    ''' quantities. When no checked column is above zero, the result is empty and LastSerial equals
    ''' the iidno passed in.
    ''' </summary>
    Private Function BuildReportText(ByVal iidno As Double, ByVal nrcdno As String, vouctype As String, vouctypename As String, ByRef tbl As DataRow) As String
        ' Under On Error Resume Next, a statement that raises an error, such as reading a column
        ' the row lacks, is skipped and execution goes on with the next statement, so the function
        ' still returns whatever text it has built.
        On Error Resume Next
        Dim ff As New Scripting.FileSystemObject
        Dim i As Double
        Dim vv1, vv2, vv3, vv4, vv5, vv6, vv7, vv8, vv9, vv10 As String

        Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder()

        ' i numbers lines within this row only and is raised only after a line is appended, so
        ' skipped columns leave no gap. For example, if only QtyWeaver and QtyPrint are above
        ' zero, they get 1 and 2.
        i = 1
        ' From 2018 on, up to ten columns are checked and two or three quantity fields are filled.
        ' Below 2018, only three columns are checked and one quantity field is filled.
        If AppStartup.VersionText >= 2018 Then
            ' Val of an empty string gives 0, so a blank or DBNull value writes no line. Val reads
            ' a leading number, so "12.5" gives 12.5 and passes the test.
            If Val("" & tbl("QtyReceived")) > 0 Then
                ' The serial is raised before it is used, so with iidno passed as 5 the first line
                ' written carries 6.
                iidno = iidno + 1
                vv1 = iidno & st
                vv2 = "IG" & st
                vv3 = nrcdno & st
                ' Unlike the other fields, vouctype gets no st appended, so it sits directly
                ' against the counter field that follows.
                vv4 = vouctype
                vv5 = i & st
                vv6 = "" & st
                ' CStr(False) is "False", so the figures are zeroed only when DesignNo's text is
                ' exactly that and VersionText is 2020 or more. For example, DesignNo "False" at
                ' 2021 writes 0 in all three fields, while the same row at 2019 writes the real
                ' quantities.
                If Not (("" & tbl("DesignNo").ToString) = CStr(False) And VersionText >= 2020) Then
                    ' FormatNumber with 2 decimals, a leading zero and no grouping turns 1234.5
                    ' into "1234.50" and 0.456 into "0.46". The same quantity fills both the first
                    ' and second quantity fields.
                    vv7 = FormatNumber(Val("" & tbl("QtyReceived")), 2, TriState.True, TriState.False, TriState.False) & st
                    vv8 = FormatNumber(Val("" & tbl("QtyReceived")), 2, TriState.True, TriState.False, TriState.False) & st
                    ' Only the QtyReceived line carries BalQty in the third quantity field; the
                    ' QtyWeaver through QtyFolding lines leave that field empty.
                    vv9 = FormatNumber(Val("" & tbl("BalQty")), 2, TriState.True, TriState.False, TriState.False) & st
                Else
                    vv7 = "0" & st
                    vv8 = "0" & st
                    vv9 = "0" & st
                End If
                sb.Append(vv1 & vv2 & vv3 & vv4 & vv5 & vv6 & vv7 & vv8 & vv9 & vv10 & Environment.NewLine)
                i = i + 1
            End If
            If Val("" & tbl("QtyWeaver")) > 0 Then
                iidno = iidno + 1
                vv1 = iidno & st
                vv2 = "IG" & st
                vv3 = nrcdno & st
                vv4 = vouctype
                vv5 = i & st
                vv6 = "" & st
                If Not (("" & tbl("DesignNo").ToString) = CStr(False) And VersionText >= 2020) Then
                    vv7 = FormatNumber(Val("" & tbl("QtyWeaver")), 2, TriState.True, TriState.False, TriState.False) & st
                    vv8 = FormatNumber(Val("" & tbl("QtyWeaver")), 2, TriState.True, TriState.False, TriState.False) & st
                Else
                    vv7 = "0" & st
                    vv8 = "0" & st
                End If
                ' vv9 is reset here because it may still hold BalQty text from the QtyReceived
                ' line; without this, that balance would repeat on this line.
                vv9 = "" & st
                sb.Append(vv1 & vv2 & vv3 & vv4 & vv5 & vv6 & vv7 & vv8 & vv9 & vv10 & Environment.NewLine)
                i = i + 1
            End If

            ' The QtyProdUnit, QtyWeaverOwn, QtyDyeing, QtyMakeUp and QtyFolding blocks below
            ' follow the same layout as the QtyWeaver block. Each is skipped when its own column
            ' is zero or blank.
            If Val("" & tbl("QtyProdUnit")) > 0 Then
                iidno = iidno + 1
                vv1 = iidno & st
                vv2 = "IG" & st
                vv3 = nrcdno & st
                vv4 = vouctype
                vv5 = i & st
                vv6 = "" & st
                If Not (("" & tbl("DesignNo").ToString) = CStr(False) And VersionText >= 2020) Then
                    vv7 = FormatNumber(Val("" & tbl("QtyProdUnit")), 2, TriState.True, TriState.False, TriState.False) & st
                    vv8 = FormatNumber(Val("" & tbl("QtyProdUnit")), 2, TriState.True, TriState.False, TriState.False) & st
                Else
                    vv7 = "0" & st
                    vv8 = "0" & st
                End If
                vv9 = "" & st
                sb.Append(vv1 & vv2 & vv3 & vv4 & vv5 & vv6 & vv7 & vv8 & vv9 & vv10 & Environment.NewLine)
                i = i + 1
            End If
            If Val("" & tbl("QtyWeaverOwn")) > 0 Then
                iidno = iidno + 1
                vv1 = iidno & st
                vv2 = "IG" & st
                vv3 = nrcdno & st
                vv4 = vouctype
                vv5 = i & st
                vv6 = "" & st
                If Not (("" & tbl("DesignNo").ToString) = CStr(False) And VersionText >= 2020) Then
                    vv7 = FormatNumber(Val("" & tbl("QtyWeaverOwn")), 2, TriState.True, TriState.False, TriState.False) & st
                    vv8 = FormatNumber(Val("" & tbl("QtyWeaverOwn")), 2, TriState.True, TriState.False, TriState.False) & st
                Else
                    vv7 = "0" & st
                    vv8 = "0" & st
                End If
                vv9 = "" & st
                sb.Append(vv1 & vv2 & vv3 & vv4 & vv5 & vv6 & vv7 & vv8 & vv9 & vv10 & Environment.NewLine)
                i = i + 1
            End If

            If Val("" & tbl("QtyDyeing")) > 0 Then
                iidno = iidno + 1
                vv1 = iidno & st
                vv2 = "IG" & st
                vv3 = nrcdno & st
                vv4 = vouctype
                vv5 = i & st
                vv6 = "" & st
                If Not (("" & tbl("DesignNo").ToString) = CStr(False) And VersionText >= 2020) Then
                    vv7 = FormatNumber(Val("" & tbl("QtyDyeing")), 2, TriState.True, TriState.False, TriState.False) & st
                    vv8 = FormatNumber(Val("" & tbl("QtyDyeing")), 2, TriState.True, TriState.False, TriState.False) & st
                Else
                    vv7 = "0" & st
                    vv8 = "0" & st
                End If
                vv9 = "" & st
                sb.Append(vv1 & vv2 & vv3 & vv4 & vv5 & vv6 & vv7 & vv8 & vv9 & vv10 & Environment.NewLine)
                i = i + 1
            End If

            If Val("" & tbl("QtyPrint")) > 0 Then
                iidno = iidno + 1
                vv1 = iidno & st
                vv2 = "IG" & st
                vv3 = nrcdno & st
                vv4 = vouctype
                vv5 = i & st
                vv6 = "" & st
                ' The QtyPrint line has no DesignNo check, so its two quantities are written even
                ' when the neighbouring lines would be zeroed.
                vv7 = FormatNumber(Val("" & tbl("QtyPrint")), 2, TriState.True, TriState.False, TriState.False) & st
                vv8 = FormatNumber(Val("" & tbl("QtyPrint")), 2, TriState.True, TriState.False, TriState.False) & st
                vv9 = "" & st
                sb.Append(vv1 & vv2 & vv3 & vv4 & vv5 & vv6 & vv7 & vv8 & vv9 & vv10 & Environment.NewLine)
                i = i + 1
            End If

            If Val("" & tbl("QtyMakeUp")) > 0 Then
                iidno = iidno + 1
                vv1 = iidno & st
                vv2 = "IG" & st
                vv3 = nrcdno & st
                vv4 = vouctype
                vv5 = i & st
                vv6 = "" & st
                If Not (("" & tbl("DesignNo").ToString) = CStr(False) And VersionText >= 2020) Then
                    vv7 = FormatNumber(Val("" & tbl("QtyMakeUp")), 2, TriState.True, TriState.False, TriState.False) & st
                    vv8 = FormatNumber(Val("" & tbl("QtyMakeUp")), 2, TriState.True, TriState.False, TriState.False) & st
                Else
                    vv7 = "0" & st
                    vv8 = "0" & st
                End If
                vv9 = "" & st
                sb.Append(vv1 & vv2 & vv3 & vv4 & vv5 & vv6 & vv7 & vv8 & vv9 & vv10 & Environment.NewLine)
                i = i + 1
            End If

            If Val("" & tbl("QtyFolding")) > 0 Then
                iidno = iidno + 1
                vv1 = iidno & st
                vv2 = "IG" & st
                vv3 = nrcdno & st
                vv4 = vouctype
                vv5 = i & st
                vv6 = "" & st
                If Not (("" & tbl("DesignNo").ToString) = CStr(False) And VersionText >= 2020) Then
                    vv7 = FormatNumber(Val("" & tbl("QtyFolding")), 2, TriState.True, TriState.False, TriState.False) & st
                    vv8 = FormatNumber(Val("" & tbl("QtyFolding")), 2, TriState.True, TriState.False, TriState.False) & st
                Else
                    vv7 = "0" & st
                    vv8 = "0" & st
                End If
                vv9 = "" & st
                sb.Append(vv1 & vv2 & vv3 & vv4 & vv5 & vv6 & vv7 & vv8 & vv9 & vv10 & Environment.NewLine)
                i = i + 1
            End If

            ' This line is written when the decoded column that feeds the second quantity field is
            ' above zero. The first and third quantity fields come from two other decoded columns,
            ' and the sixth field takes a decoded value instead of staying empty.
            If Val("" & tbl(StringDecoder.ReadString(55435))) > 0 Then
                iidno = iidno + 1
                vv1 = iidno & st
                vv2 = "IG" & st
                vv3 = nrcdno & st
                vv4 = vouctype
                vv5 = i & st
                ' This is the only kind of line in the 2018 branch whose sixth field is filled;
                ' every column-named block writes an empty sixth field.
                vv6 = StringDecoder.ReadString(1208) & st
                If Not (("" & tbl("DesignNo").ToString) = CStr(False) And VersionText >= 2020) Then
                    vv7 = FormatNumber(Val("" & tbl(StringDecoder.ReadString(55475))), 2, TriState.True, TriState.False, TriState.False) & st
                    vv8 = FormatNumber(Val("" & tbl(StringDecoder.ReadString(55435))), 2, TriState.True, TriState.False, TriState.False) & st
                    vv9 = FormatNumber(Val("" & tbl(StringDecoder.ReadString(55460))), 2, TriState.True, TriState.False, TriState.False) & st
                Else
                    vv7 = "0" & st
                    vv8 = "0" & st
                    vv9 = "0" & st
                End If
                sb.Append(vv1 & vv2 & vv3 & vv4 & vv5 & vv6 & vv7 & vv8 & vv9 & vv10 & Environment.NewLine)
                i = i + 1
            End If

            ' Uses the same layout as the block above, with its own decoded column names and
            ' sixth-field value. Like that block, it is tested on the column that feeds the second
            ' quantity field.
            If Val("" & tbl(StringDecoder.ReadString(55502))) > 0 Then
                iidno = iidno + 1
                vv1 = iidno & st
                vv2 = "IG" & st
                vv3 = nrcdno & st
                vv4 = vouctype
                vv5 = i & st
                vv6 = StringDecoder.ReadString(1215) & st
                If Not (("" & tbl("DesignNo").ToString) = CStr(False) And VersionText >= 2020) Then
                    vv7 = FormatNumber(Val("" & tbl(StringDecoder.ReadString(55550))), 2, TriState.True, TriState.False, TriState.False) & st
                    vv8 = FormatNumber(Val("" & tbl(StringDecoder.ReadString(55502))), 2, TriState.True, TriState.False, TriState.False) & st
                    vv9 = FormatNumber(Val("" & tbl(StringDecoder.ReadString(55531))), 2, TriState.True, TriState.False, TriState.False) & st
                Else
                    vv7 = "0" & st
                    vv8 = "0" & st
                    vv9 = "0" & st
                End If
                sb.Append(vv1 & vv2 & vv3 & vv4 & vv5 & vv6 & vv7 & vv8 & vv9 & vv10 & Environment.NewLine)
                i = i + 1
            End If
            ' iidno is passed ByVal, so the last number written is handed back only through
            ' LastSerial. With iidno passed as 5 and three columns above zero, LastSerial becomes
            ' 8.
            LastSerial = iidno
        Else
            ' Below 2018, only QtyReceived, QtyWeaver and QtyProdUnit are checked, and DesignNo is
            ' not consulted, so real quantities are always written here.
            If Val("" & tbl("QtyReceived")) > 0 Then
                iidno = iidno + 1
                vv1 = iidno & st
                vv2 = "IG" & st
                vv3 = nrcdno & st
                vv4 = vouctype
                vv5 = i & st
                vv6 = "" & st
                ' Only the first quantity field is filled; the second and third are written empty.
                ' For example, QtyReceived 7 gives a seventh field of "7.00" followed by two empty
                ' fields.
                vv7 = FormatNumber(Val("" & tbl("QtyReceived")), 2, TriState.True, TriState.False, TriState.False) & st
                vv8 = "" & st
                vv9 = "" & st
                sb.Append(vv1 & vv2 & vv3 & vv4 & vv5 & vv6 & vv7 & vv8 & vv9 & vv10 & Environment.NewLine)
                i = i + 1
            End If

            If Val("" & tbl("QtyWeaver")) > 0 Then
                iidno = iidno + 1
                vv1 = iidno & st
                vv2 = "IG" & st
                vv3 = nrcdno & st
                vv4 = vouctype
                vv5 = i & st
                vv6 = "" & st
                vv7 = FormatNumber(Val("" & tbl("QtyWeaver")), 2, TriState.True, TriState.False, TriState.False) & st
                vv8 = "" & st
                vv9 = "" & st
                sb.Append(vv1 & vv2 & vv3 & vv4 & vv5 & vv6 & vv7 & vv8 & vv9 & vv10 & Environment.NewLine)
                i = i + 1
            End If

            If Val("" & tbl("QtyProdUnit")) > 0 Then
                iidno = iidno + 1
                vv1 = iidno & st
                vv2 = "IG" & st
                vv3 = nrcdno & st
                vv4 = vouctype
                vv5 = i & st
                vv6 = "" & st
                vv7 = FormatNumber(Val("" & tbl("QtyProdUnit")), 2, TriState.True, TriState.False, TriState.False) & st
                vv8 = "" & st
                vv9 = "" & st
                sb.Append(vv1 & vv2 & vv3 & vv4 & vv5 & vv6 & vv7 & vv8 & vv9 & vv10 & Environment.NewLine)
                i = i + 1
            End If
        End If
        ' This assignment is what sets LastSerial in the older branch. In the newer branch it
        ' repeats the value already stored.
        LastSerial = iidno
        ' Assigning to the function name sets the return value. The text has a newline after each
        ' line written, so a row that produced three lines returns three newline-terminated lines.
        BuildReportText = sb.ToString
    End Function


End Class
