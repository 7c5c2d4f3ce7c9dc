' Copies the first _rowCount entries of _records into consecutive rows of a named sheet of
' SpreadsheetControl1's document, starting at row index 2 and writing each field into a fixed
' column index. Some fields are converted with Val, and three amounts are summed into two extra
' columns. The workbook and sheet are kept in shared AppStartup fields. All writes run between
' BeginUpdate and EndUpdate. Which cells get set or turned red depends on _deducteeCount
' thresholds, Newconsolfile() and per-record values.
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Private Sub FillWorksheet2()
        ' i is the target row index and advances once per record on every path, so record k always
        ' lands on row k + 2.
        Dim i As Double = 2
        Dim k As Double
        ' Storing these in AppStartup lets other code reach the same document and sheet after this
        ' call.
        AppStartup.SourceWorkbook = SpreadsheetControl1.Document
        AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(30733))
        ' EndUpdate sits in Finally so batch mode is closed even if a write throws, for example
        ' when CDate rejects a value.
        AppStartup.SourceWorkbook.BeginUpdate()
        Try
        With AppStartup.SummarySheet
            ' When _rowCount is 0 nothing is written. _records must hold at least _rowCount
            ' entries.
            For k = 0 To _rowCount - 1
                ' Below 2013, column 0 gets a fixed text instead of the record's own value.
                If _deducteeCount < 2013 Then
                    .Cells(i, 0).SetValue(StringDecoder.ReadString(30862))
                Else
                    .Cells(i, 0).SetValue(_records(k).c1VoorgangsNummer)
                End If
                .Cells(i, 4).SetValue(_records(k).c1PersoonlijkGebruik)
                .Cells(i, 28).SetValue(_records(k).c2Sectie1Srl)
                .Cells(i, 29).SetValue(_records(k).c2Sectie6Srl)

                .Cells(i, 31).SetValue(_records(k).c3PrijsIngevoerd)
                .Cells(i, 32).SetValue(_records(k).c4InvoiceNRO)
                .Cells(i, 33).SetValue(_records(k).c5InvoiceDate)
                .Cells(i, 34).SetValue(_records(k).c6NPCountry)
                .Cells(i, 53).SetValue(_records(k).c7Sectie7Srl)

                .Cells(i, 3).SetValue(_records(k).c7Sectie7Srl)
                .Cells(i, 2).SetValue(_records(k).c1LoonBelasting)
                .Cells(i, 1).SetValue(_records(k).c1AangiftePeriode)
                .Cells(i, 53).SetValue(_records(k).c7Sectie7Srl)
                ' Val reads only a leading number, so text such as "abc" becomes 0 rather than an
                ' error.
                .Cells(i, 6).SetValue(Val(_records(k).c3PrijsBetaald))
                .Cells(i, 7).SetValue(_records(k).c12VervoerMiddel)
                .Cells(i, 9).SetValue(Val(_records(k).c13Sectie16Srl))
                ' c12VervoerMiddel is used only when c6VansOfVervoerMiddelNM is empty. CDate
                ' throws if the chosen text is not a date.
                .Cells(i, 15).SetValue(CDate(IIf(Len(_records(k).c6VansOfVervoerMiddelNM) <= 0, _records(k).c12VervoerMiddel, _records(k).c6VansOfVervoerMiddelNM)))
                .Cells(i, 16).SetValue(Val(_records(k).c13BezemIdent))
                .Cells(i, 10).SetValue(_records(k).c12btwIngevoerd)
                .Cells(i, 17).SetValue(_records(k).c16BTWinvoerd)
                .Cells(i, 18).SetValue(_records(k).c17PrijsOpdagdoc)
                .Cells(i, 19).SetValue(_records(k).c10BTWOpgegevencodes)
                .Cells(i, 20).SetValue(_records(k).c11dagdoccdVanBelasting)
                .Cells(i, 13).SetValue(Val(_records(k).c7Ind4d7eBedrag))
                .Cells(i, 12).SetValue(Val(_records(k).c8Ind5aBedrag))
                .Cells(i, 11).SetValue(Val(_records(k).c9Ind5bBedrag))
                If (_records(k).c20Sectie2Gegevensind5b = "") Then
                    .Cells(i, 8).SetValue(StringDecoder.ReadString(955))
                Else
                    .Cells(i, 8).SetValue(_records(k).c20Sectie2Gegevensind5b)
                End If

                ' Example: amounts "10", "2.5" and "" give 12.5. The same sum is written again to
                ' column 25.
                .Cells(i, 14).SetValue(Val(_records(k).c7Ind4d7eBedrag) + Val(_records(k).c8Ind5aBedrag) + Val(_records(k).c9Ind5bBedrag))
                .Cells(i, 22).SetValue(Val(_records(k).c21Xseqnummer))
                .Cells(i, 23).SetValue(_records(k).c22MRNGegevens)
                .Cells(i, 24).SetValue(_records(k).c1LoonBelasting)
                .Cells(i, 25).SetValue(Val(_records(k).c7Ind4d7eBedrag) + Val(_records(k).c8Ind5aBedrag) + Val(_records(k).c9Ind5bBedrag))
                .Cells(i, 26).SetValue(Val(_records(k).c13BezemIdent))
                .Cells(i, 38).SetValue(Val(_records(k).c9Ind5bBedrag))
                .Cells(i, 39).SetValue(Val(_records(k).c8Ind5aBedrag))
                .Cells(i, 40).SetValue(Val(_records(k).c7Ind4d7eBedrag))
                .Cells(i, 42).SetValue(_records(k).c233LankdIncremental)
                ' Columns 43 and 44 are written only from 2017 on. Otherwise they keep any earlier
                ' content.
                If _deducteeCount >= 2017 Then
                    If _records(k).c14XAangifteSrl2 = StringDecoder.ReadString(958) Then
                        .Cells(i, 43).SetValue(StringDecoder.ReadString(20234))
                    Else
                        .Cells(i, 43).SetValue(StringDecoder.ReadString(20202))
                    End If

                    If _records(k).c18OorsprFormule = StringDecoder.ReadString(958) Then
                        .Cells(i, 44).SetValue(StringDecoder.ReadString(20234))
                    ElseIf _records(k).c18OorsprFormule = StringDecoder.ReadString(955) Then

                        .Cells(i, 44).SetValue(StringDecoder.ReadString(20202))
                    Else
                        ' Values matching neither code clear the cell.
                        .Cells(i, 44).SetValue("")
                    End If
                End If
                .Cells(i, 49).SetValue(_records(k).c3rdLandVB)
                .Cells(i, 50).SetValue(_records(k).c0C1Xseqnummer)
                .Cells(i, 51).SetValue(_records(k).c1VoorgangsNummer)
                .Cells(i, 27).SetValue("")
                ' Example: "2" puts a red marker in column 41, while "1" or "" clears it.
                If Val(_records(k).c0C1Xseqnummer) > 1 Then
                    .Cells(i, 41).Value = StringDecoder.ReadString(21832)
                    .Cells(i, 41).Font.Color = Color.Red
                Else
                    .Cells(i, 41).Value = ""
                End If
                ' When Newconsolfile() is true, only records whose c2HoofdProcedure matches get
                ' column 2 turned red and reach the check below. All others move to the next row
                ' and skip it.
                If Newconsolfile() Then
                    If Newconsolfile() = True And _records(k).c2HoofdProcedure = StringDecoder.ReadString(955) Then
                        .Cells(i, 2).Font.Color = Color.Red
                    Else
                        i = i + 1
                        Continue For
                    End If
                End If
                ' Trim stops surrounding spaces from preventing a match.
                If Trim(_records(k).c0C1Xseqnummer) = StringDecoder.ReadString(21330) Then
                    .Cells(i, 2).Font.Color = Color.Red
                End If

                i = i + 1
            Next
        End With
        Finally
        AppStartup.SourceWorkbook.EndUpdate()
        End Try
    End Sub

End Class
