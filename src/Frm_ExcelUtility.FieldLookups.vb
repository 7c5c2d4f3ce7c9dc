' Looks up a column by matching a name against the rows in _rows and converts free-form section
' text to a fixed code. The four lookup functions all scan _rows from the start up to RecordIndex,
' inclusive, and stop at the first row whose name matches after trimming and ignoring case. The
' Key variants compare FieldName and start at row 0. The Label variants compare SetupFieldName and
' start at row 1. The Amount variants return ColNo as a number, and the Text variants return Col.
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' Returns 0 when no row matches, so a caller cannot tell a missing field from a stored column
    ''' number of 0.
    ''' </summary>
    Private Function FindAmountByKey(fieldName As String) As Double

        Dim colNo As Double = 0
        ' The upper bound is inclusive, so RecordIndex must be a valid index into _rows. The
        ' Double counter is converted to an integer index when it is used.
        For i As Double = 0 To RecordIndex

            If UCase(Trim(_rows(i).FieldName)) = UCase(Trim(fieldName)) Then
                colNo = CDbl(_rows(i).ColNo)
                Exit For
            End If

        Next i
        Return colNo

    End Function

    ''' <summary>
    ''' Works like FindAmountByKey but returns the Col text, and returns Nothing when there is no
    ''' match.
    ''' </summary>
    Private Function FindTextByKey(fieldName As String) As String
        Dim colNo As String = Nothing
        For i As Double = 0 To RecordIndex
            If UCase(Trim(_rows(i).FieldName)) = UCase(Trim(fieldName)) Then
                colNo = _rows(i).Col
                Exit For
            End If
        Next i
        Return colNo
    End Function

    ''' <summary>
    ''' Matches on SetupFieldName rather than FieldName, and returns 0 when there is no match.
    ''' </summary>
    Private Function FindAmountByLabel(vSearchVal As String) As Double
        Dim colNo As Double = 0
        ' Starts at row 1, so row 0 is never compared by either Label lookup.
        For i As Double = 1 To RecordIndex
            If UCase(Trim(_rows(i).SetupFieldName)) = UCase(Trim(vSearchVal)) Then
                colNo = CDbl(_rows(i).ColNo)
                Exit For
            End If
        Next i
        Return colNo
    End Function

    ''' <summary>
    ''' Returns Nothing when no row from 1 to RecordIndex has a matching SetupFieldName.
    ''' </summary>
    Private Function FindTextByLabel(vSearchVal As String) As String
        Dim colNo As String = Nothing
        For i As Double = 1 To RecordIndex
            If UCase(Trim(_rows(i).SetupFieldName)) = UCase(Trim(vSearchVal)) Then
                colNo = _rows(i).Col
                Exit For
            End If
        Next i
        Return colNo
    End Function

    ''' <summary>
    ''' Right-aligns text in ten characters by adding spaces on the left. For example, "ABC" has
    ''' length 3, so the loop runs 7 times and the result is seven spaces followed by "ABC". An
    ''' empty input returns an empty string.
    ''' </summary>
    Private Function PadToWidthTen(oldFiller As String) As String
        On Error Resume Next
        Dim fill As String = ""
        If Len(oldFiller) > 0 Then
            ' When the input is 10 or more characters long, the range is empty, so the text comes
            ' back unchanged and is not cut.
            For i As Integer = 1 To 10 - Len(oldFiller)
                fill = fill + " "
            Next i
        Else
            fill = ""
        End If
        Return fill & oldFiller
    End Function

    ''' <summary>
    ''' Each input is trimmed and uppercased before it is compared, so " 194c " gives "194C". Any
    ''' text that matches no branch leaves the return value unset, and the function returns Nothing.
    ''' </summary>
    Public Function getSectionCodeFY2013(section As String) As String
        On Error Resume Next
        If UCase(Trim(section)) = "194I" Then
            getSectionCodeFY2013 = "194I"
        ElseIf UCase(Trim(section)) = "194A" Then
            getSectionCodeFY2013 = "194A"
        ElseIf UCase(Trim(section)) = "194J" Then
            getSectionCodeFY2013 = "194J"
        ElseIf UCase(Trim(section)) = "194C" Then
            getSectionCodeFY2013 = "194C"
        ElseIf UCase(Trim(section)) = "194Q" Then
            getSectionCodeFY2013 = "194Q"
        ElseIf UCase(Trim(section)) = "194B" Then
            getSectionCodeFY2013 = "194B"
        ElseIf UCase(Trim(section)) = "194D" Then
            getSectionCodeFY2013 = "194D"
        ElseIf UCase(Trim(section)) = "194G" Then
            getSectionCodeFY2013 = "194G"
        ElseIf UCase(Trim(section)) = "194F" Then
            getSectionCodeFY2013 = "194F"
        ElseIf UCase(Trim(section)) = "26QF" Then
            getSectionCodeFY2013 = "26QF"
        ElseIf UCase(Trim(section)) = "26QG" Then
            getSectionCodeFY2013 = "26QG"
        ElseIf UCase(Trim(section)) = "26QH" Then
            getSectionCodeFY2013 = "26QH"
        ElseIf UCase(Trim(section)) = "26QI" Then
            getSectionCodeFY2013 = "26QI"
        ElseIf UCase(Trim(section)) = "26QJ" Then
            getSectionCodeFY2013 = "26QJ"
        ElseIf UCase(Trim(section)) = "194H" Then
            getSectionCodeFY2013 = "194H"
        ElseIf UCase(Trim(section)) = "194K" Then
            getSectionCodeFY2013 = "194K"
        ElseIf UCase(Trim(section)) = "194O" Then
            getSectionCodeFY2013 = "194O"
        ElseIf UCase(Trim(section)) = "194M" Then
            getSectionCodeFY2013 = "194M"
        ElseIf UCase(Trim(section)) = "194N" Then
            getSectionCodeFY2013 = "194N"
        ElseIf UCase(Trim(section)) = "194LA" Then
            getSectionCodeFY2013 = "194LA"
        ElseIf UCase(Trim(section)) = "194LB" Then
            getSectionCodeFY2013 = "194LB"
        ElseIf UCase(Trim(section)) = "194LBA" Then
            getSectionCodeFY2013 = "194LBC"
        ElseIf UCase(Trim(section)) = "1940" Then
            getSectionCodeFY2013 = "1940"
        ElseIf UCase(Trim(section)) = "1941" Then
            getSectionCodeFY2013 = "1941"
        ElseIf UCase(Trim(section)) = "1942" Then
            getSectionCodeFY2013 = "1942"
        ElseIf UCase(Trim(section)) = "1943" Then
            getSectionCodeFY2013 = "1943"
        ElseIf UCase(Trim(section)) = "26QE" Then
            getSectionCodeFY2013 = "26QE"
        ElseIf UCase(Trim(section)) = "194LBB" Or UCase(Trim(section)) = "194LBA_I" Or UCase(Trim(section)) = "194LBA_II" Then
            If UCase(Trim(section)) = "194LBA_I" Then
                getSectionCodeFY2013 = "194LBB"
            ElseIf UCase(Trim(section)) = "194LBA_II" Then
                getSectionCodeFY2013 = "194LBC"
            End If
        ElseIf UCase(Trim(section)) = "194LBC" Then
            getSectionCodeFY2013 = "194LBA"
        ElseIf UCase(Trim(section)) = "26QD" Or UCase(Trim(section)) = "133APC" Then
            getSectionCodeFY2013 = "26QD"
        ElseIf UCase(Trim(section)) = "26QC" Then
            getSectionCodeFY2013 = "26QC"
        ElseIf UCase(Trim(section)) = "26QB" Then
            getSectionCodeFY2013 = "26QB"
        ElseIf UCase(Trim(section)) = "26QA" Then
            getSectionCodeFY2013 = "26QA"
        ElseIf UCase(Trim(section)) = "196B" Then
            getSectionCodeFY2013 = "196BA"
        ElseIf UCase(Trim(section)) = "196A" Then
            getSectionCodeFY2013 = "196B"
        ElseIf UCase(Trim(section)) = "1946A" Then
            getSectionCodeFY2013 = "1946A"
        ElseIf UCase(Trim(section)) = "195_NRE" Then
            getSectionCodeFY2013 = "200A1"
        End If

    End Function

End Class
