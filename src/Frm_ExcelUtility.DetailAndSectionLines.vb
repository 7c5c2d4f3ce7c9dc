' Turns per-row amounts and section settings into newline-terminated, delimiter-separated text
' lines for an export. For each row of _rows, one line is written per positive amount field, and
' the last serial number used is handed back through LastSerial so the next call can carry on the
' sequence. Other helpers count how many amount columns in a row or a DataRow are positive, and
' which column set is checked depends on AppStartup.VersionText. When AppStartup.DownloadUrl
' matches a fixed string, the section helpers switch to a fixed single entry; otherwise they read
' names from Sections. BuildExportText does the final formatting of the section list.
Option Strict Off
Option Explicit On
Imports Activation
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form
#Region "Declaration"
#End Region


    ''' <summary>
    ''' Sr_no is passed by value. Each emitted line takes the next number, and the final value is
    ''' stored in LastSerial so the caller can continue the sequence. If no line is emitted,
    ''' LastSerial gets Sr_no unchanged and the result is an empty string.
    ''' </summary>
    Private Function BuildDetailLines(ByVal Sr_no As Double, ByVal Deductee_Code As String,
     ByVal CD_Deductee_Description As String, ByVal BSR_Branch_Code As String, Optional ByVal Deductee_Index As Double = 0) As String

        BuildDetailLines = Nothing

        ' A statement that raises an error is skipped and execution carries on with the next one,
        ' so the method still reaches the final assignment and returns whatever had been appended
        ' up to then.
        On Error Resume Next

        Dim Book_205 As New System.Text.StringBuilder()
        Dim fs
        fs = New Scripting.FileSystemObject()

        ' A per-call counter for the fifth field that starts at 1 and goes up only after a line is
        ' written, so the lines are numbered 1, 2, 3 in the order they are written. For example,
        ' if the first amount is zero but the other two are positive, those two lines get 1 and 2.
        Dim Employer2012 As Double = 1
        Dim CH1, CH2, CH3, CH4, CH5, CH6, CH7, CH8, CH9, CH10 As String

        ' Val returns 0 for blank or non-numeric text, so only a positive amount produces a line.
        ' For example, with Sr_no passed as 4 and this field "1500", the line gets serial 5 and
        ' amount "1500.00".
        If Val(_rows(Deductee_Index).CHLN_TaxAmo_Ded1) > 0 Then
            Sr_no += 1
            CH1 = CStr(Sr_no) & TextHelper.FieldDelimiter()
            CH2 = StringDecoder.ReadString(1070) & TextHelper.FieldDelimiter()
            CH3 = Deductee_Code & TextHelper.FieldDelimiter()
            ' No delimiter is appended here, unlike the other fields, so the description text runs
            ' straight into the field that follows it.
            CH4 = CD_Deductee_Description
            CH5 = CStr(Employer2012) & TextHelper.FieldDelimiter()
            CH6 = StringDecoder.ReadString(1077) & TextHelper.FieldDelimiter()
            ' The arguments give two decimals, a leading zero, no parentheses for negatives and no
            ' digit grouping, so 0.5 becomes "0.50" and 1500 becomes "1500.00".
            CH7 = FormatNumber(Val(_rows(Deductee_Index).CHLN_TaxAmo_Ded1), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldDelimiter()
            ' These two fields are empty and hold only their delimiters, so the columns after them
            ' stay in fixed positions.
            CH8 = "" & TextHelper.FieldDelimiter()
            CH9 = "" & TextHelper.FieldDelimiter()

            Book_205.Append(CH1 & CH2 & CH3 & CH4 & _
                            CH5 & CH6 & CH7 & CH8 & _
                            CH9 & CH10 & _
                            Environment.NewLine)
            Employer2012 += 1
        End If
        ' Same layout as the block above. Only the literal in the sixth field and the amount that
        ' is read are different.
        If Val(_rows(Deductee_Index).chlnIntrstpayble) > 0 Then
            Sr_no += 1
            CH1 = CStr(Sr_no) & TextHelper.FieldDelimiter()
            CH2 = StringDecoder.ReadString(1070) & TextHelper.FieldDelimiter()
            CH3 = Deductee_Code & TextHelper.FieldDelimiter()
            CH4 = CD_Deductee_Description
            CH5 = CStr(Employer2012) & TextHelper.FieldDelimiter()
            CH6 = StringDecoder.ReadString(1088) & TextHelper.FieldDelimiter()
            CH7 = FormatNumber(Val(_rows(Deductee_Index).chlnIntrstpayble), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldDelimiter()
            CH8 = "" & TextHelper.FieldDelimiter()
            CH9 = "" & TextHelper.FieldDelimiter()
            Book_205.Append(CH1 & CH2 & CH3 & CH4 & _
                            CH5 & CH6 & CH7 & CH8 & _
                            CH9 & CH10 & _
                            Environment.NewLine)
            Employer2012 = Employer2012 + 1
        End If
        ' The third and last possible line for this row, again using the same layout.
        If Val(_rows(Deductee_Index).CHALN_Fee_234E_Amo) > 0 Then
            Sr_no += 1
            CH1 = CStr(Sr_no) & TextHelper.FieldDelimiter()
            CH2 = StringDecoder.ReadString(1070) & TextHelper.FieldDelimiter()
            CH3 = Deductee_Code & TextHelper.FieldDelimiter()
            CH4 = CD_Deductee_Description
            CH5 = CStr(Employer2012) & TextHelper.FieldDelimiter()
            CH6 = StringDecoder.ReadString(1110) & TextHelper.FieldDelimiter()
            CH7 = FormatNumber(Val(_rows(Deductee_Index).CHALN_Fee_234E_Amo), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldDelimiter()
            CH8 = "" & TextHelper.FieldDelimiter()
            CH9 = "" & TextHelper.FieldDelimiter()

            Book_205.Append(CH1 & CH2 & CH3 & CH4 & _
                            CH5 & CH6 & CH7 & CH8 & _
                            CH9 & CH10 & _
                            Environment.NewLine)
            Employer2012 += 1
        End If
        LastSerial = Sr_no

        BuildDetailLines = Book_205.ToString

    End Function

    ''' <summary>
    ''' The parameter is used as an index into _rows. A Double function starts at 0, so the result
    ''' is 0 to 3. For example, fields "12", "" and "3" give 2.
    ''' </summary>
    Private Function CountFlagsInRow(ByVal Deductee_Code As Double) As Double

        CountFlagsInRow = Nothing
        If Val(_rows(Deductee_Code).chlnnoDC_2_K) > 0 Then CountFlagsInRow = CountFlagsInRow + 1
        If Val(_rows(Deductee_Code).chlnnoDC_2_M) > 0 Then CountFlagsInRow = CountFlagsInRow + 1
        If Val(_rows(Deductee_Code).chlnnoDC_234E) > 0 Then CountFlagsInRow = CountFlagsInRow + 1

    End Function

    ''' <summary>
    ''' Prefixing "" turns a DBNull cell into an empty string, and Val reads that as 0, so null
    ''' cells are not counted. The result starts at 0.
    ''' </summary>
    Private Function CountRowFlags(ByRef cPy_Row As DataRow) As Double
        CountRowFlags = Nothing

        ' With Option Strict Off this comparison is made numerically. It selects a set of ten
        ' columns for 2018 and later, and a set of three columns otherwise.
        If AppStartup.VersionText >= 2018 Then
            If Val("" & cPy_Row(StringDecoder.ReadString(55011))) > 0 Then CountRowFlags = CountRowFlags + 1
            If Val("" & cPy_Row(StringDecoder.ReadString(55063))) > 0 Then CountRowFlags = CountRowFlags + 1
            If Val("" & cPy_Row(StringDecoder.ReadString(55123))) > 0 Then CountRowFlags = CountRowFlags + 1
            If Val("" & cPy_Row(StringDecoder.ReadString(55263))) > 0 Then CountRowFlags = CountRowFlags + 1
            If Val("" & cPy_Row(StringDecoder.ReadString(55191))) > 0 Then CountRowFlags = CountRowFlags + 1
            If Val("" & cPy_Row(StringDecoder.ReadString(55331))) > 0 Then CountRowFlags = CountRowFlags + 1
            If Val("" & cPy_Row(StringDecoder.ReadString(55383))) > 0 Then CountRowFlags = CountRowFlags + 1
            If Val("" & cPy_Row(StringDecoder.ReadString(55435))) > 0 Then CountRowFlags = CountRowFlags + 1
            If Val("" & cPy_Row(StringDecoder.ReadString(55502))) > 0 Then CountRowFlags = CountRowFlags + 1
            If Val("" & cPy_Row(StringDecoder.ReadString(55581))) > 0 Then CountRowFlags = CountRowFlags + 1
        Else
            If Val("" & cPy_Row(StringDecoder.ReadString(57351))) > 0 Then CountRowFlags = CountRowFlags + 1
            If Val("" & cPy_Row(StringDecoder.ReadString(57368))) > 0 Then CountRowFlags = CountRowFlags + 1
            If Val("" & cPy_Row(StringDecoder.ReadString(57385))) > 0 Then CountRowFlags = CountRowFlags + 1
        End If

    End Function

    Private Function BuildSectionText(ByVal Sr_no As Double, ByVal Section_Count As Double,
     ByVal Options_Text As String, ByVal Status_Text As String) As String
        On Error Resume Next

        Dim strSection As String
        ' Holds up to 21 names, at indices 0 through 20.
        Dim arrSections(20) As String
        Dim Section_Index As Double
        Dim Section_Loop As Double
        Dim Unique_Count As Integer = 0
        Dim Book_Sections As New System.Text.StringBuilder()

        Section_Index = 0
        Unique_Count = 0
        Section_Index = 0

        ' In this mode a single fixed entry is passed with a count of 1, and Sections is not
        ' scanned.
        If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
            strSection = Sections(0).SectionTitle
            arrSections(Section_Index) = StringDecoder.ReadString(82900)
            Section_Index += 1
            Book_Sections.Append(BuildExportText(Section_Index, arrSections, Sr_no, Section_Count, Status_Text, Options_Text))
        Else
            strSection = Sections(0).DefaultSectionName
            arrSections(Section_Index) = strSection
            Section_Index += 1
            ' Sections(0) is compared with itself first and skipped. After that, a name is added
            ' only when it differs, ignoring case and surrounding spaces, from the name added just
            ' before it. So only neighbouring duplicates collapse: "A", "a ", "B", "A" gives A, B,
            ' A.
            For Section_Loop = 0 To UBound(Sections, 1)
                If UCase(Trim(Sections(Section_Loop).DefaultSectionName)) <> UCase(Trim(strSection)) Then
                    strSection = Sections(Section_Loop).DefaultSectionName
                    arrSections(Section_Index) = strSection
                    Section_Index += 1
                End If
            Next
            ' The count passed on comes from CountUniqueEntries, not from Section_Index.
            Unique_Count = CInt(CountUniqueEntries())
            Book_Sections.Append(BuildExportText(Unique_Count, arrSections, Sr_no, Section_Count, Status_Text, Options_Text))
        End If

        BuildSectionText = Book_Sections.ToString

    End Function

    ''' <summary>
    ''' Starts from 0, as any Double function does. In the fixed mode it returns InitialMatchCount.
    ''' Otherwise it counts the entries of Sections whose trimmed, upper-cased name equals
    ''' Section_Name. For example, "A" against "a ", "A", "B" gives 2.
    ''' </summary>
    Private Function CountMatchingSections(ByVal Section_Name As String) As Double
        On Error Resume Next

        Dim Section_Loop As Double

        If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
            CountMatchingSections = InitialMatchCount
        Else
            For Section_Loop = 0 To UBound(Sections, 1)
                If UCase(Trim(Section_Name)) = UCase(Trim(Sections(Section_Loop).DefaultSectionName)) Then
                    CountMatchingSections += 1
                End If
            Next
        End If

    End Function

End Class
