' Builds a multi-line report in which each of LastRow passes yields one field line and one record
' block. The field line joins a running record number, fixed strings from
' Activation.StringDecoder, a date from the data sheet, a count of rows in _sourceTable and values
' chosen by DownloadUrl and the numeric VersionText. Each field line goes to LogWriter.Write,
' while the record text from the builder that matches DownloadUrl is gathered into the returned
' string. Activation.RowCounter.RecordNumber is shared state that advances once per row, so
' numbering continues from wherever earlier calls left it.
Imports ExcelTestVB.clsFileInfo
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports System.Math
Imports System.Data
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet

Imports System.Text
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraSpreadsheet.Utils
Imports DevExpress.XtraSpreadsheet.Services
Imports WatiN.Core
Imports ExcelTestVB.ExcelUpload
Imports WebtelDownload.Ext
Imports Express


Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' strsection is read by position only when DownloadUrl does not match the first test and
    ''' VersionText is 2012 or lower, and then it needs at least LastRow elements. If LastRow is
    ''' below 1, the loop never runs and an empty string comes back. A fractional LastRow such as
    ''' 2.5 runs rows 1 and 2 only.
    ''' </summary>
    Private Function BuildSectionReport(ByVal LastRow As Double, ByRef strsection() As String) As String
        ' ############################### function BuildSectionReport ####################################
        ' # Purpose : to build the section report text, one line for each row
        ' ###################################################################################################

        Dim FSO As New Scripting.FileSystemObject
        ' These are declared with no type, so they are Object. Each holds one field value followed
        ' by Suffix(), and their numeric order is the column order of the output line.
        Dim field01, field02, field03, field04, field05, field06, field07, field08, field09, field10,
            field11, field12, field13, field14, field15, field16, field17, field18, field19, field20,
            field21, field22, field23, field24, field25, field26, field27, field28, field29, field30,
            field31, field32, field33, field34, field35
        Dim rowIndex As Double
        Dim stringBuilderxml As New Text.StringBuilder()
        ' stringBuilderxml holds only the current row's text. reportBuilder keeps the record text
        ' of every row for the return value.
        Dim reportBuilder As New Text.StringBuilder()
        Try
            ' The query is deferred, so each Count() below runs it again over _sourceTable.
            ' field05 therefore reflects the table as it is when each row is built.
            Dim selectedRows = From row In _sourceTable.AsEnumerable()
                               Where IsEmptyAmountRow(row)
                               Select row

            For rowIndex = 1 To LastRow
                ' The counter is raised before it is read, so a counter at 5 on entry with LastRow
                ' 3 gives record numbers 6, 7 and 8.
                Activation.RowCounter.RecordNumber += 1

                field01 = CStr(Activation.RowCounter.RecordNumber) & Activation.TextHelper.Suffix()
                field02 = Activation.StringDecoder.ReadString(927) & Activation.TextHelper.Suffix()
                field03 = Activation.StringDecoder.ReadString(45674) & Activation.TextHelper.Suffix()
                field04 = Activation.StringDecoder.ReadString(45674) & Activation.TextHelper.Suffix()
                field05 = selectedRows.Count().ToString() & Activation.TextHelper.Suffix()
                field06 = Activation.StringDecoder.ReadString(958) & Activation.TextHelper.Suffix()
                field07 = Activation.StringDecoder.ReadString(21330) & Activation.TextHelper.Suffix()
                ' Fields 08 to 16 carry no value. Only Suffix() is kept, so that the later fields
                ' stay in their column positions.
                field08 = Activation.TextHelper.Suffix() & ""
                field09 = Activation.TextHelper.Suffix() & ""
                field10 = Activation.TextHelper.Suffix() & ""
                field11 = Activation.TextHelper.Suffix() & ""
                field12 = Activation.TextHelper.Suffix() & ""
                field13 = Activation.TextHelper.Suffix() & ""
                field14 = Activation.TextHelper.Suffix() & ""
                field15 = Activation.TextHelper.Suffix() & ""
                field16 = Activation.TextHelper.Suffix() & ""
                ' CDate throws if the display text is not a date. Any exception skips the rest of
                ' the loop, the error is shown, and the function then returns Nothing.
                field17 = Activation.AppStartup.ReplaceText(Activation.AppStartup.ReplaceText(Activation.AppStartup.ReplaceText(CDate(Activation.AppStartup.DataSheet.Cells(30, 1).DisplayText).ToString(Activation.StringDecoder.ReadString(83842)), Activation.StringDecoder.ReadString(356), ""), Activation.StringDecoder.ReadString(17030), ""), Activation.StringDecoder.ReadString(21327), "") & Activation.TextHelper.Suffix()

                ' When DownloadUrl equals this value, field18 comes from the export file path and
                ' field21 from the deductor type. Otherwise field18 repeats field17's date and
                ' field21 comes from the row's section.
                If Activation.AppStartup.DownloadUrl = Activation.StringDecoder.ReadString(18055) Then
                    ' The trimmed GetCodeLabel result is formatted with the same pattern as
                    ' field17. The same three substrings are removed, and then two more.
                    field18 = Activation.AppStartup.ReplaceText(Activation.AppStartup.ReplaceText(Activation.AppStartup.ReplaceText(Activation.AppStartup.ReplaceText(Activation.AppStartup.ReplaceText(Format(Trim(GetCodeLabel(_exportFilePath)), Activation.StringDecoder.ReadString(83842)), Activation.StringDecoder.ReadString(356), ""), Activation.StringDecoder.ReadString(17030), ""), Activation.StringDecoder.ReadString(21327), ""), Activation.StringDecoder.ReadString(83859), ""), Activation.StringDecoder.ReadString(83862), "") & Activation.TextHelper.Suffix()
                    field19 = Activation.TextHelper.Suffix() & ""
                    field20 = Activation.TextHelper.Suffix() & ""
                    ' CDbl throws on a VersionText that is not numeric. The Catch block then ends
                    ' the whole report.
                    If CDbl(Activation.AppStartup.VersionText) < 2013 Then
                        ' The code from Cells(15, 1) is looked up and compared with eight values.
                        ' A match on any of them picks ReadString(59304), and no match picks
                        ' ReadString(59297). Or and IIf do not short-circuit, so all eight lookups
                        ' and both results are always evaluated.
                        field21 = IIf((Trim(Activation.AppStartup.GetDeductorTypeCode(Trim(Activation.AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = Activation.StringDecoder.ReadString(49354)) Or
                                      (Trim(Activation.AppStartup.GetDeductorTypeCode(Trim(Activation.AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = Activation.StringDecoder.ReadString(29797)) Or
                                      (Trim(Activation.AppStartup.GetDeductorTypeCode(Trim(Activation.AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = Activation.StringDecoder.ReadString(29837)) Or
                                      (Trim(Activation.AppStartup.GetDeductorTypeCode(Trim(Activation.AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = Activation.StringDecoder.ReadString(34674)) Or
                                      (Trim(Activation.AppStartup.GetDeductorTypeCode(Trim(Activation.AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = Activation.StringDecoder.ReadString(49374)) Or
                                      (Trim(Activation.AppStartup.GetDeductorTypeCode(Trim(Activation.AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = Activation.StringDecoder.ReadString(34641)) Or
                                      (Trim(Activation.AppStartup.GetDeductorTypeCode(Trim(Activation.AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = Activation.StringDecoder.ReadString(35637)) Or
                                      (Trim(Activation.AppStartup.GetDeductorTypeCode(Trim(Activation.AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = Activation.StringDecoder.ReadString(35727)),
                                      Activation.StringDecoder.ReadString(59304), Activation.StringDecoder.ReadString(59297)) & Activation.TextHelper.Suffix()
                    Else
                        ' From version 2013 on, field21 is left empty in this branch.
                        field21 = Activation.TextHelper.Suffix() & ""
                    End If
                Else
                    ' This is the same expression as field17, so both fields hold the same date
                    ' text and fail the same way on a non-date cell.
                    field18 = Activation.AppStartup.ReplaceText(Activation.AppStartup.ReplaceText(Activation.AppStartup.ReplaceText(CDate(Activation.AppStartup.DataSheet.Cells(30, 1).DisplayText).ToString(Activation.StringDecoder.ReadString(83842)), Activation.StringDecoder.ReadString(356), ""), Activation.StringDecoder.ReadString(17030), ""), Activation.StringDecoder.ReadString(21327), "") & Activation.TextHelper.Suffix()
                    field19 = Activation.TextHelper.Suffix() & ""
                    field20 = Activation.TextHelper.Suffix() & ""

                    If CDbl(Activation.AppStartup.VersionText) > 2012 Then
                        field21 = Activation.TextHelper.Suffix() & ""
                    Else
                        ' rowIndex 1 reads strsection(0), so the array is used from index 0 in row
                        ' order. An index past its end throws and is caught.
                        field21 = Trim(getSectionCode(strsection(rowIndex - 1))) & Activation.TextHelper.Suffix()
                    End If
                End If

                field22 = Activation.TextHelper.Suffix() & ""
                field23 = Activation.TextHelper.Suffix() & ""
                field24 = Activation.TextHelper.Suffix() & ""
                field25 = Activation.TextHelper.Suffix() & ""
                field26 = Activation.TextHelper.Suffix() & ""
                ' Fields 27 to 35 all carry the same decoded string. Only field28 is trimmed
                ' first.
                field27 = Activation.StringDecoder.ReadString(1013) & Activation.TextHelper.Suffix()
                field28 = Trim(Activation.StringDecoder.ReadString(1013)) & Activation.TextHelper.Suffix()
                field29 = Activation.StringDecoder.ReadString(1013) & Activation.TextHelper.Suffix()
                field30 = Activation.StringDecoder.ReadString(1013) & Activation.TextHelper.Suffix()
                field31 = Activation.StringDecoder.ReadString(1013) & Activation.TextHelper.Suffix()
                field32 = Activation.StringDecoder.ReadString(1013) & Activation.TextHelper.Suffix()
                field33 = Activation.StringDecoder.ReadString(1013) & Activation.TextHelper.Suffix()
                field34 = Activation.StringDecoder.ReadString(1013) & Activation.TextHelper.Suffix()
                field35 = Activation.StringDecoder.ReadString(1013) & Activation.TextHelper.Suffix()
                ' These are form fields, not locals. They are overwritten on each row, so after
                ' the loop they hold the last row's values.
                _salaryNoteFifteenText = Activation.TextHelper.Suffix() & ""
                _salaryNoteSixteenText = Activation.TextHelper.Suffix() & ""
                _salaryNoteSeventeenText = Activation.TextHelper.Suffix() & ""
                _salaryNoteEighteenText = ""
                ' Above 2011, the eighteenth note carries the trimmed decoded string. Otherwise it
                ' is an empty value with only Suffix(). The nineteenth note is the same in both
                ' branches.
                If CDbl(Activation.AppStartup.VersionText) > 2011 Then
                    _salaryNoteEighteenText = Trim(Activation.StringDecoder.ReadString(1013)) & Activation.TextHelper.Suffix()
                    _salaryNoteNineteenText = Activation.TextHelper.Suffix() & ""
                Else
                    _salaryNoteEighteenText = Activation.TextHelper.Suffix() & ""
                    _salaryNoteNineteenText = Activation.TextHelper.Suffix() & ""
                End If
                ' For example, version 2014 takes this branch and appends all five notes. Version
                ' 2011 fails this test and falls to the ElseIf, which leaves out the nineteenth
                ' note.
                If CDbl(Activation.AppStartup.VersionText) > 2011 Then
                    stringBuilderxml.Append(field01 & field02 & field03 & field04 & field05 & field06 & field07 & field08 & field09 & field10 &
                                            field11 & field12 & field13 & field14 & field15 & field16 & field17 & field18 & field19 & field20 &
                                            field21 & field22 & field23 & field24 & field25 & field26 & field27 & field28 & field29 & field30 &
                                            field31 & field32 & field33 & field34 & field35 &
                                            _salaryNoteFifteenText & _salaryNoteSixteenText & _salaryNoteSeventeenText & _salaryNoteEighteenText & _salaryNoteNineteenText & Environment.NewLine)
                ElseIf (CDbl(Activation.AppStartup.VersionText) > 2010) And (CDbl(Activation.AppStartup.VersionText) < 2013) Then
                    ' This line runs only for versions above 2010 up to 2011. Version 2010 or
                    ' lower appends nothing, so LogWriter receives an empty builder for that row.
                    stringBuilderxml.Append(field01 & field02 & field03 & field04 & field05 & field06 & field07 & field08 & field09 & field10 &
                                            field11 & field12 & field13 & field14 & field15 & field16 & field17 & field18 & field19 & field20 &
                                            field21 & field22 & field23 & field24 & field25 & field26 & field27 & field28 & field29 & field30 &
                                            field31 & field32 & field33 & field34 & field35 &
                                            _salaryNoteFifteenText & _salaryNoteSixteenText & _salaryNoteSeventeenText & _salaryNoteEighteenText & Environment.NewLine)
                End If

                ' This write runs before the record text below is appended, so it holds only this
                ' row's field line. The builder is cleared after it, so the line is not returned
                ' as well.
                Activation.LicenseValidator.LogWriter.Write(stringBuilderxml)
                stringBuilderxml.Clear()
                ' This is the same DownloadUrl test as for field18. It picks one of four record
                ' builders, each called with the same fixed arguments. If none matches, the row
                ' adds nothing to the returned text.
                If Activation.AppStartup.DownloadUrl = Activation.StringDecoder.ReadString(18055) Then
                    stringBuilderxml.Append(BuildRecordText(1, 1, "", Activation.AppStartup.VersionText, 0))

                ElseIf Activation.AppStartup.DownloadUrl = Activation.StringDecoder.ReadString(29164) Then
                    stringBuilderxml.Append(BuildReport(1, 1, Activation.AppStartup.VersionText, 0))

                ElseIf Activation.AppStartup.DownloadUrl = Activation.StringDecoder.ReadString(29157) Then
                    stringBuilderxml.Append(BuildReportText2(1, 1, Activation.AppStartup.VersionText, 0))

                ElseIf Activation.AppStartup.DownloadUrl = Activation.StringDecoder.ReadString(29148) Then
                    stringBuilderxml.Append(BuildReportText3(1, 1, Activation.AppStartup.VersionText, 0))
                End If

                ' Record text that no write has taken is kept for the return value, and the next
                ' row starts from an empty builder.
                reportBuilder.Append(stringBuilderxml.ToString())
                stringBuilderxml.Clear()

                ' This method raises the counter only at the top of the loop, once per row, so
                ' the next line number written after this row is not skipped.

            Next

            ' The result is the record text of all rows joined in row order, with no separator
            ' added here.
            BuildSectionReport = reportBuilder.ToString()

        Catch ex As Exception
            ' After the message, the function returns Nothing. Rows already passed to LogWriter
            ' stay written, and RecordNumber stays advanced for each row that started.
            MsgBox(ex.Message)
        End Try

    End Function

End Class
