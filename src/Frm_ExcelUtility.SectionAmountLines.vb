' Turns one deductee's amounts into tab-separated text lines, one per positive amount, from either
' a row of _rows picked by index or a DataRow with fixed column names. Each line holds a running
' serial, the literal V, the PAN, the name, a code counting from 1 within the call, a section code
' and the amount with two decimals. Both methods start from the caller's serial, add one per line
' written and store the final value in LastSerial. A caller that feeds LastSerial into the next
' call keeps serials unbroken across deductees. A call that writes nothing returns an empty string
' and sets LastSerial to the value passed in.
Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Writes one line per positive amount, always in the order 192A, 192J, 194C. serialNo is
    ''' passed ByVal, so the advanced count comes back only through LastSerial.
    ''' </summary>
    Private Function BuildReportText(ByVal serialNo As Double, ByVal panNo As String, ByVal deducteeName As String,
                                    ByVal narration As String,
                                    Optional ByVal rowIndex As Double = 0) As String
        ' Runtime errors propagate to the caller. This covers a rowIndex outside _rows or a
        ' non-numeric VersionText.
        On Error GoTo 0
        Dim FsO As New Scripting.FileSystemObject
        Dim sltype, slSplit, slPan, slDeducteeName, Deducteecode, sSection, sTDSAmt, sDeduDate As Object
        Dim sb As New Text.StringBuilder
        Dim SLNO As Double


        SLNO = 1

        ' Val reads only a leading number, so blank or text amounts give 0 and, like negatives,
        ' produce no line. CInt rounds a .5 rowIndex to the nearest even integer, so 2.5 selects
        ' row 2.
        If Val(_rows(CInt(rowIndex)).Amount1) > 0 Then
            serialNo = serialNo + 1
            sltype = serialNo & ChrW(9)
            slSplit = "V" & ChrW(9)
            slPan = panNo & ChrW(9)
            ' deducteeName gets no trailing tab, so the name runs straight into the code column
            ' unless the caller's string already ends with one.
            slDeducteeName = deducteeName
            ' SLNO numbers lines within this deductee only. With serialNo 10 and amounts 500, 0
            ' and 1234.5, the lines get serials 11 and 12, codes 1 and 2, and amounts 500.00 and
            ' 1234.50, since digit grouping is off. LastSerial ends at 12.
            Deducteecode = SLNO & ChrW(9)
            sSection = "192A" & ChrW(9)
            If CDbl(Activation.AppStartup.VersionText) >= 2020 Then
                ' For an NRI row when the version is 2020 or later, the amount is left blank but
                ' its tab is kept, so the section column and everything before it stay in place.
                If ("" & Me._rows(CInt(rowIndex)).ResidentStatus).Trim.ToUpper = "NRI" And CDbl(Activation.AppStartup.VersionText) >= 2020 Then
                    sTDSAmt = "" & ChrW(9)
                Else
                    sTDSAmt = FormatNumber(CStr(Val(_rows(CInt(rowIndex)).Amount1)), 2, True, False, False) & ChrW(9)
                End If
            Else
                sTDSAmt = FormatNumber(CStr(Val(_rows(CInt(rowIndex)).Amount1)), 2, True, False, False) & ChrW(9)
            End If

            ' The date field is empty with no tab, so each line from this method ends right after
            ' the amount's tab.
            sDeduDate = ""

            sb.Append(sltype & slSplit & slPan & slDeducteeName & Deducteecode & sSection & sTDSAmt & sDeduDate & Environment.NewLine)
            SLNO = SLNO + 1
        End If

        If Val(_rows(CInt(rowIndex)).Amount2) > 0 Then
            serialNo = serialNo + 1

            sltype = serialNo & ChrW(9)
            slSplit = "V" & ChrW(9)
            slPan = panNo & ChrW(9)
            slDeducteeName = deducteeName
            Deducteecode = SLNO & ChrW(9)
            sSection = "192J" & ChrW(9)
            If CDbl(Activation.AppStartup.VersionText) >= 2020 Then
                If ("" & Me._rows(CInt(rowIndex)).ResidentStatus).Trim.ToUpper = "NRI" And CDbl(Activation.AppStartup.VersionText) >= 2020 Then
                    sTDSAmt = "" & ChrW(9)
                Else
                    sTDSAmt = FormatNumber(Val(_rows(CInt(rowIndex)).Amount2), 2, True, False, False) & ChrW(9)
                End If
            Else
                sTDSAmt = FormatNumber(Val(_rows(CInt(rowIndex)).Amount2), 2, True, False, False) & ChrW(9)
            End If

            sDeduDate = ""
            Val(_rows(CInt(rowIndex)).Amount1)

            sb.Append(sltype & slSplit & slPan & slDeducteeName & Deducteecode & sSection & sTDSAmt & sDeduDate & Environment.NewLine)
            SLNO = SLNO + 1
        End If


        If Val(_rows(CInt(rowIndex)).Amount3) > 0 Then
            serialNo = serialNo + 1

            sltype = serialNo & ChrW(9)
            slSplit = "V" & ChrW(9)
            slPan = panNo & ChrW(9)
            slDeducteeName = deducteeName
            Deducteecode = SLNO & ChrW(9)
            sSection = "194C" & ChrW(9)
            If CDbl(Activation.AppStartup.VersionText) >= 2020 Then
                If ("" & Me._rows(CInt(rowIndex)).ResidentStatus).Trim.ToUpper = "NRI" And CDbl(Activation.AppStartup.VersionText) >= 2020 Then
                    sTDSAmt = "" & ChrW(9)
                Else
                    sTDSAmt = FormatNumber(Val(_rows(CInt(rowIndex)).Amount3), 2, True, False, False) & ChrW(9)
                End If
            Else
                sTDSAmt = FormatNumber(Val(_rows(CInt(rowIndex)).Amount3), 2, True, False, False) & ChrW(9)
            End If

            sDeduDate = ""
            Val(_rows(CInt(rowIndex)).Amount3)

            sb.Append(sltype & slSplit & slPan & slDeducteeName & Deducteecode & sSection & sTDSAmt & sDeduDate & Environment.NewLine)
        End If


        LastSerial = serialNo
        Return sb.ToString
    End Function
    Private Function BuildDataRowText(ByVal serialNo As Double, ByVal panNo As String, ByVal deducteeName As String,
                                     ByVal narration As String, ByRef dataRow As DataRow) As String
        ' Errors such as a missing column in dataRow are not raised to the caller, so an empty or
        ' partial string can come back.
        On Error Resume Next
        Dim sb As New Text.StringBuilder
        Dim FsO As New Scripting.FileSystemObject
        Dim sltype, slSplit, slPan, slDeducteeName, Deducteecode, sSection, sTDSAmt, sDeduDate, sRemarks, sTotal As String
        Dim slNo As Double

        slNo = 1

        ' Columns drVal, drVal_94IC and drVal_94A map to sections 194I, 194C and 194A in that
        ' fixed order. A DBNull cell becomes an empty string through the concatenation and so
        ' reads as 0.
        If Val("" & dataRow.Item("drVal")) > 0 Then
            serialNo = serialNo + 1
            sltype = serialNo & ChrW(9)
            slSplit = "V" & ChrW(9)
            slPan = panNo & ChrW(9)
            slDeducteeName = deducteeName
            Deducteecode = slNo & ChrW(9)
            sSection = "194I" & ChrW(9)
            ' No resident-status or version check applies here, so every positive amount is
            ' written with two decimals.
            sTDSAmt = FormatNumber(Val("" & dataRow.Item("drVal")), 2, True, False, False) & ChrW(9)
            ' Unlike the _rows method, date and remarks each keep a tab, so these lines carry two
            ' extra empty columns before the line end.
            sDeduDate = "" & ChrW(9)
            sRemarks = "" & ChrW(9)

            sb.Append(sltype & slSplit & slPan & slDeducteeName & Deducteecode & sSection & sTDSAmt & sDeduDate & sRemarks & sTotal & Environment.NewLine)
            slNo = slNo + 1
        End If

        If Val("" & dataRow.Item("drVal_94IC")) > 0 Then
            serialNo = serialNo + 1

            sltype = serialNo & ChrW(9)
            slSplit = "V" & ChrW(9)
            slPan = panNo & ChrW(9)
            slDeducteeName = deducteeName
            Deducteecode = slNo & ChrW(9)
            sSection = "194C" & ChrW(9)
            sTDSAmt = FormatNumber(Val("" & dataRow.Item("drVal_94IC")), 2, True, False, False) & ChrW(9)
            sDeduDate = "" & ChrW(9)
            sRemarks = "" & ChrW(9)

            sb.Append(sltype & slSplit & slPan & slDeducteeName & Deducteecode & sSection & sTDSAmt & sDeduDate & sRemarks & sTotal & Environment.NewLine)
            slNo = slNo + 1
        End If

        If Val("" & dataRow.Item("drVal_94A")) > 0 Then
            serialNo = serialNo + 1

            sltype = serialNo & ChrW(9)
            slSplit = "V" & ChrW(9)
            slPan = panNo & ChrW(9)
            slDeducteeName = deducteeName
            Deducteecode = slNo & ChrW(9)
            sSection = "194A" & ChrW(9)
            sTDSAmt = FormatNumber(Val("" & dataRow.Item("drVal_94A")), 2, True, False, False) & ChrW(9)
            sDeduDate = "" & ChrW(9)
            sRemarks = "" & ChrW(9)

            sb.Append(sltype & slSplit & slPan & slDeducteeName & Deducteecode & sSection & sTDSAmt & sDeduDate & sRemarks & sTotal & Environment.NewLine)
            slNo = slNo + 1
        End If


        LastSerial = serialNo
        Return sb.ToString
    End Function
End Class
