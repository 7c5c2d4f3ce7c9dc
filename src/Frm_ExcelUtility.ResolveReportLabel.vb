' Maps a form name to a report label by comparing the upper-cased name against a chain of stored
' strings, each fetched by number from Activation.StringDecoder.ReadString, and returning the
' string paired with the first one that matches. Two entries also depend on a year taken from the
' application's data sheet, so the same name can give different labels as the worksheet changes.
' The method keeps no state between calls and writes nothing back to the sheet.
Imports DevExpress.Spreadsheet
Imports Express
Imports ExtExpress
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Branches are tested top to bottom and the first equal one wins, so moving an entry above
    ''' another that compares against the same text would change which label comes back. Each
    ''' ReadString call is made only when its branch is reached.
    ''' </summary>
    Private Function ResolveReportLabel(ByVal formName As String) As String
        Dim reportLabel As String
        ' Read before any name is tested, from the cell at row 30, column B (the indexes are
        ' zero-based), taking at most its first four characters. Only the
        ' two year-dependent entries use it.
        Dim YearTo As String = Microsoft.VisualBasic.Left(Activation.AppStartup.DataSheet.Cells(29, 1).DisplayText.ToString, 4)
        ' This test has no Trim, so a name with leading or trailing spaces fails it and every
        ' other untrimmed test below. For this entry and the one keyed by 34752, the label
        ' returned is the same stored text that was matched.
        If UCase(formName) = Activation.StringDecoder.ReadString(34745) Then
            reportLabel = Activation.StringDecoder.ReadString(34745)
        ElseIf UCase(formName) = Activation.StringDecoder.ReadString(34547) Then
            reportLabel = Activation.StringDecoder.ReadString(86088)
        ElseIf UCase(formName) = Activation.StringDecoder.ReadString(34752) Then
            reportLabel = Activation.StringDecoder.ReadString(34752)
        ElseIf UCase(Trim(formName)) = Activation.StringDecoder.ReadString(34508) Then
            reportLabel = Activation.StringDecoder.ReadString(85962)
        ElseIf UCase(Trim(formName)) = Activation.StringDecoder.ReadString(81672) Then
            reportLabel = Activation.StringDecoder.ReadString(86095)
        ElseIf UCase(Trim(formName)) = Activation.StringDecoder.ReadString(34538) Then
            reportLabel = Activation.StringDecoder.ReadString(86102)
        ElseIf UCase(Trim(formName)) = Activation.StringDecoder.ReadString(81927) Then
            reportLabel = Activation.StringDecoder.ReadString(86109)
        ElseIf UCase(Trim(formName)) = Activation.StringDecoder.ReadString(81918) Then
            reportLabel = Activation.StringDecoder.ReadString(86116)
        ElseIf UCase(Trim(formName)) = Activation.StringDecoder.ReadString(34578) Or UCase(Trim(formName)) = Activation.StringDecoder.ReadString(65255) Then
            reportLabel = Activation.StringDecoder.ReadString(85969)
        ElseIf UCase(Trim(formName)) = Activation.StringDecoder.ReadString(52462) Or UCase(Trim(formName)) = Activation.StringDecoder.ReadString(34700) Then
            reportLabel = Activation.StringDecoder.ReadString(85976)
        ElseIf UCase(Trim(formName)) = Activation.StringDecoder.ReadString(52481) Or UCase(Trim(formName)) = Activation.StringDecoder.ReadString(34717) Then
            reportLabel = Activation.StringDecoder.ReadString(85983)
        ElseIf UCase(Trim(formName)) = Activation.StringDecoder.ReadString(52500) Or UCase(Trim(formName)) = Activation.StringDecoder.ReadString(35272) Then
            reportLabel = Activation.StringDecoder.ReadString(85990)
        ElseIf UCase(formName) = Activation.StringDecoder.ReadString(1233) Then
            reportLabel = Activation.StringDecoder.ReadString(1226)
        ElseIf UCase(formName) = Activation.StringDecoder.ReadString(1249) Then
            reportLabel = Activation.StringDecoder.ReadString(1242)
        ElseIf UCase(formName) = Activation.StringDecoder.ReadString(34689) Then
            reportLabel = Activation.StringDecoder.ReadString(86123)
        ElseIf UCase(formName) = Activation.StringDecoder.ReadString(34734) Then
            reportLabel = Activation.StringDecoder.ReadString(86130)
        ElseIf UCase(formName) = Activation.StringDecoder.ReadString(1265) Then
            reportLabel = Activation.StringDecoder.ReadString(1258)
        ElseIf UCase(formName) = Activation.StringDecoder.ReadString(1283) Then
            reportLabel = Activation.StringDecoder.ReadString(1276)
        ElseIf UCase(formName) = Activation.StringDecoder.ReadString(34556) Then
            reportLabel = Activation.StringDecoder.ReadString(86039)
        ElseIf UCase(formName) = Activation.StringDecoder.ReadString(1299) Then
            reportLabel = Activation.StringDecoder.ReadString(1292)
        ElseIf UCase(formName) = Activation.StringDecoder.ReadString(1315) Then
            reportLabel = Activation.StringDecoder.ReadString(1308)
        ElseIf UCase(formName) = Activation.StringDecoder.ReadString(1333) Then
            reportLabel = Activation.StringDecoder.ReadString(1326)
        ElseIf UCase(formName) = Activation.StringDecoder.ReadString(1349) Then
            reportLabel = Activation.StringDecoder.ReadString(1342)
        ElseIf UCase(formName) = Activation.StringDecoder.ReadString(1365) Then
            reportLabel = Activation.StringDecoder.ReadString(1358)
        ElseIf UCase(formName) = Activation.StringDecoder.ReadString(1381) Then
            reportLabel = Activation.StringDecoder.ReadString(1374)
        ElseIf UCase(formName) = Activation.StringDecoder.ReadString(52453) Then
            reportLabel = Activation.StringDecoder.ReadString(86137)
        ElseIf UCase(formName) = Activation.StringDecoder.ReadString(34759) Then
            ' Val reads the leading digits of YearTo and stops at the first non-numeric character.
            ' A cell showing "2013-14" gives 2013 and takes the first label. "2012", an empty cell
            ' (Val gives 0) or text starting with a letter all fall to the else label.
            If Val(YearTo) > 2012 Then
                reportLabel = Activation.StringDecoder.ReadString(86144)
            Else
                ' The fallback is the stored label that the entry keyed by 1381 also returns, so
                ' for years up to 2012 this name and that one give identical results.
                reportLabel = Activation.StringDecoder.ReadString(1374)
            End If
        ElseIf UCase(formName) = Activation.StringDecoder.ReadString(34770) Then
            ' This uses the same year test as the previous entry, with its own label for years
            ' above 2012 and the same shared fallback.
            If Val(YearTo) > 2012 Then
                reportLabel = Activation.StringDecoder.ReadString(86151)
            Else
                reportLabel = Activation.StringDecoder.ReadString(1374)
            End If
        ElseIf UCase(formName) = Activation.StringDecoder.ReadString(1397) Then
            reportLabel = Activation.StringDecoder.ReadString(1390)
        ElseIf UCase(formName) = Activation.StringDecoder.ReadString(1413) Then
            reportLabel = Activation.StringDecoder.ReadString(1406)
        ElseIf UCase(formName) = Activation.StringDecoder.ReadString(52427) Then
            reportLabel = Activation.StringDecoder.ReadString(86074)
        ElseIf UCase(formName) = Activation.StringDecoder.ReadString(52440) Then
            reportLabel = Activation.StringDecoder.ReadString(86067)
        ElseIf UCase(formName) = Activation.StringDecoder.ReadString(34565) Then
            reportLabel = Activation.StringDecoder.ReadString(86081)
        ElseIf UCase(formName) = Activation.StringDecoder.ReadString(65185) Then
            reportLabel = Activation.StringDecoder.ReadString(86158)
        ElseIf UCase(formName) = Activation.StringDecoder.ReadString(65196) Then
            reportLabel = Activation.StringDecoder.ReadString(86165)
        ElseIf UCase(formName) = Activation.StringDecoder.ReadString(51427) Then
            reportLabel = Activation.StringDecoder.ReadString(86172)
        End If
        ' reportLabel is never given a default, so when no branch matched the caller receives
        ' Nothing rather than an empty string.
        Return reportLabel

    End Function

End Class
