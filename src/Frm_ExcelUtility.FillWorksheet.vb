' Copies the form's in-memory records into one worksheet of the spreadsheet control's document,
' one row per record, and colors some cells red as flags. It stores the workbook and the chosen
' sheet in the shared Activation.AppStartup state, so other code that reads those members sees
' this document. The sheet is chosen by comparing AppStartup.DownloadUrl with a decoded string.
' Each record field goes to a fixed column index. Numeric text goes through Val, date text goes
' through CDate, and two columns hold a computed tax total.
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet

Partial Public Class Frm_ExcelUtility
    Inherits Form

    Private Sub FillWorksheet()
        ' Zero-based target row; it starts at 2 and is advanced once per record on every path
        ' through the loop.
        Dim minexcellrowno As Double
        minexcellrowno = 2
        Activation.AppStartup.SourceWorkbook = SpreadsheetControl1.Document

        ' Worksheets is indexed by name here, so the decoded sheet name must exist in the loaded
        ' document.
        If Activation.AppStartup.DownloadUrl = Activation.StringDecoder.ReadString(29148) Then
            Activation.AppStartup.SummarySheet = Activation.AppStartup.SourceWorkbook.Worksheets(Activation.StringDecoder.ReadString(30733))
        Else
            Activation.AppStartup.SummarySheet = Activation.AppStartup.SourceWorkbook.Worksheets(Activation.StringDecoder.ReadString(29541))
        End If

        With Activation.AppStartup.SummarySheet
            ' Runs _rowCount times, so _records must hold at least that many entries; a count of
            ' zero writes nothing. The Double counter is converted to an integer index.
            For rowno1 As Double = 0 To (_rowCount - 1)

                .Cells(minexcellrowno, 0).SetValue(_records(rowno1).minPartyCode)
                .Cells(minexcellrowno, 4).SetValue(_records(rowno1).dcremark)
                .Cells(minexcellrowno, 28).SetValue(_records(rowno1).minPartyNameOnCertificate)
                .Cells(minexcellrowno, 29).SetValue(_records(rowno1).pclient)
                .Cells(minexcellrowno, 31).SetValue(_records(rowno1).PaddressW)
                .Cells(minexcellrowno, 32).SetValue(_records(rowno1).PpanW)
                .Cells(minexcellrowno, 33).SetValue(_records(rowno1).PaddressC)
                .Cells(minexcellrowno, 34).SetValue(_records(rowno1).PpanC)
                .Cells(minexcellrowno, 53).SetValue(_records(rowno1).minpartynameNormal)

                .Cells(minexcellrowno, 3).SetValue(_records(rowno1).minpartynameNormal)
                .Cells(minexcellrowno, 2).SetValue(_records(rowno1).Pcode)
                ' This is the zero-based column 1; column 0 above receives minPartyCode.
                .Cells(minexcellrowno, 1).SetValue(_records(rowno1).minPartyCodeNormal)
                .Cells(minexcellrowno, 4).SetValue(_records(rowno1).dcremark)
                ' Val reads leading digits and gives 0 for text without them: "12abc" becomes 12,
                ' and "" becomes 0.
                .Cells(minexcellrowno, 5).SetValue(Val(_records(rowno1).mindeducteecode))
                ' CDate raises an exception if MINDODQUARTER is not text that can be read as a
                ' date.
                .Cells(minexcellrowno, 6).SetValue(CDate((_records(rowno1).MINDODQUARTER)))
                .Cells(minexcellrowno, 7).SetValue(_records(rowno1).mindtypeduction)
                .Cells(minexcellrowno, 8).SetValue(Val(_records(rowno1).rateoftax))
                ' If mineducominpaydedu has zero length, the quarter date in MINDODQUARTER is
                ' written instead. Len of Nothing is 0, so Nothing also falls back.
                .Cells(minexcellrowno, 14).SetValue(CDate(IIf(Len(_records(rowno1).mineducominpaydedu) <= 0, (_records(rowno1).MINDODQUARTER), (_records(rowno1).mineducominpaydedu))))
                .Cells(minexcellrowno, 15).SetValue(Val(_records(rowno1).mindateofchalan))
                If Activation.AppStartup.DownloadUrl = Activation.StringDecoder.ReadString(29157) Then
                    ' For this DownloadUrl value, a blank or whitespace-only serial is replaced by
                    ' a decoded default; otherwise the untrimmed value is kept.
                    .Cells(minexcellrowno, 9).SetValue(IIf(Len(Trim(_records(rowno1).mintaxchalanserillno1)) <= 0, Activation.StringDecoder.ReadString(955), _records(rowno1).mintaxchalanserillno1))
                Else
                    .Cells(minexcellrowno, 9).SetValue(_records(rowno1).mintaxchalanserillno)
                End If

                .Cells(minexcellrowno, 16).SetValue(_records(rowno1).mintaxchalanserillno2)

                .Cells(minexcellrowno, 17).SetValue(_records(rowno1).mindeccertiffromdeduct)
                .Cells(minexcellrowno, 18).SetValue(Val(_records(rowno1).mintaxic))
                .Cells(minexcellrowno, 19).SetValue(_records(rowno1).mintaxdepofreason)
                .Cells(minexcellrowno, 12).SetValue(Val(_records(rowno1).mineducationcess))
                .Cells(minexcellrowno, 11).SetValue(Val(_records(rowno1).minSHCess))
                .Cells(minexcellrowno, 10).SetValue(Val(_records(rowno1).minITtax))
                ' The total is the sum of the three Val results: 1000, 20 and 30 give 1050. Column
                ' 24 receives the same sum.
                .Cells(minexcellrowno, 13).SetValue(Val(_records(rowno1).mineducationcess) + Val(_records(rowno1).minSHCess) + Val(_records(rowno1).minITtax))
                .Cells(minexcellrowno, 20).SetValue(_records(rowno1).mindateofdeductbysingl)
                .Cells(minexcellrowno, 21).SetValue(Val(_records(rowno1).mindeductedamount))
                .Cells(minexcellrowno, 22).SetValue(_records(rowno1).mincomments)
                .Cells(minexcellrowno, 23).SetValue(_records(rowno1).Pcode)
                .Cells(minexcellrowno, 24).SetValue(Val(_records(rowno1).mineducationcess) + Val(_records(rowno1).minSHCess) + Val(_records(rowno1).minITtax))
                .Cells(minexcellrowno, 25).SetValue(Val(_records(rowno1).mindateofchalan))
                .Cells(minexcellrowno, 54).SetValue(_records(rowno1).PicParty1)
                .Cells(minexcellrowno, 55).SetValue(_records(rowno1).PipParty1)
                .Cells(minexcellrowno, 56).SetValue(_records(rowno1).PadParty1)
                .Cells(minexcellrowno, 57).SetValue(_records(rowno1).PpanParty1)
                .Cells(minexcellrowno, 42).SetValue(_records(rowno1).PicParty1)
                .Cells(minexcellrowno, 44).SetValue(_records(rowno1).PadParty1)

                ' This second write to column 34 replaces the PpanC value written earlier, so this
                ' statement's position decides what the cell keeps.
                .Cells(minexcellrowno, 34).SetValue(_records(rowno1).ppanParty1arr)

                .Cells(minexcellrowno, 35).SetValue(_records(rowno1).Pnamemincolm)
                .Cells(minexcellrowno, 30).SetValue(_records(rowno1).minNatureofpayment)
                .Cells(minexcellrowno, 36).SetValue(_records(rowno1).pclient1)
                .Cells(minexcellrowno, 37).SetValue(_records(rowno1).minITtax)
                .Cells(minexcellrowno, 38).SetValue(_records(rowno1).minSHCess)
                .Cells(minexcellrowno, 39).SetValue(_records(rowno1).mineducationcess)
                .Cells(minexcellrowno, 49).SetValue(_records(rowno1).mincomments)
                .Cells(minexcellrowno, 50).SetValue(_records(rowno1).PpanC1)
                .Cells(minexcellrowno, 27).SetValue("")
                ' Val must exceed 1: "2" writes the decoded marker in red, while "1", "" or
                ' non-numeric text clears the cell.
                If Val(_records(rowno1).PpanC1) > 1 Then
                    .Cells(minexcellrowno, 40).SetValue(Activation.StringDecoder.ReadString(21832))
                    .Cells(minexcellrowno, 40).Font.Color = Color.Red
                Else
                    .Cells(minexcellrowno, 40).SetValue("")
                End If

                ' When Newconsolfile is True, a record whose pclientconsol differs from the
                ' decoded string keeps its written cells but skips the PAN check below. A matching
                ' record gets column 2 in red and continues.
                If Newconsolfile() = True Then
                    If Newconsolfile() = True And _records(rowno1).pclientconsol = Activation.StringDecoder.ReadString(955) Then
                        .Cells(minexcellrowno, 2).Font.Color = Color.Red
                    Else
                        minexcellrowno = minexcellrowno + 1
                        Continue For
                    End If
                End If
                ' The trimmed PpanC1 is compared with a decoded string; on a match, the Pcode cell
                ' in column 2 turns red.
                If Trim(_records(rowno1).PpanC1) = Activation.StringDecoder.ReadString(21330) Then
                    .Cells(minexcellrowno, 2).Font.Color = Color.Red
                End If

                ' Advances to the next sheet row; the Continue For path above does the same step.
                minexcellrowno = minexcellrowno + 1

            Next
        End With
    End Sub

End Class
