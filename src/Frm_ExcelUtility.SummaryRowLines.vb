' Turns rows of the summary sheet into delimited text lines for one challan serial, and optionally
' adds a report block from BuildExcelReport. A first pass over the summary rows may set
' _isTemplateLoaded. A second pass writes each matching row into the form's _salaryNote… fields
' plus SectionTitle, then joins those fields into one line. The function relies on
' AppStartup.SummarySheet being set before the call, and it shares RowCounter.RecordNumber,
' RowCounter.ErrorFlag and _excessAmount with later calls and with BuildExcelReport.
Imports System.Text
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds one delimited line for each summary row whose column 8 amount is positive and whose
    ''' column 18 value equals challanSerial. The lines are returned joined together. If anything throws, the
    ''' lines built so far are dropped and the function returns Nothing.
    ''' </summary>
    Private Function BuildReportText2(ByVal challanSerial As Integer, ByVal totamount As String, ByVal lastLineNumber As Integer, Optional ByVal Invfilenm As String = "", Optional ByVal matchdeducteecode As Boolean = False, Optional ByVal ChkAllzero As Boolean = False) As String
        ' Declared outside the Try so the Catch block can report which row index was being
        ' processed when the exception was thrown.
        Dim i As Int32 = 0
        Try

            Dim bankAmt As Double
            Dim totamountnew As Integer
            ' Takes the number in the file name, for example "3.xls" becomes Val("3") = 3. It is
            ' used in the wait message and compared with AppStartup.TaxRate - 2 and with maxrow.
            totamountnew = Val(Replace(Invfilenm, ".xls", ""))
            Dim xstr As New StringBuilder

            ' Counts lines within this call, starting at 1, and is written as the fifth field of
            ' each line.
            bankAmt = 1

            ' RecordNumber is the running line number across calls and starts one past lastLineNumber.
            RowCounter.RecordNumber = lastLineNumber + 1

            Dim FSO As Scripting.FileSystemObject
            FSO = New Scripting.FileSystemObject

            Dim ws As DevExpress.Spreadsheet.IWorkbook = SpreadsheetControl1.Document
            ' AppStartup.SummarySheet must already be assigned, otherwise this line throws and the
            ' Catch path returns Nothing.
            Dim CN_Hdr_Maxrow As Integer = AppStartup.SummarySheet.GetDataRange().BottomRowIndex
            AppStartup.ReportSheet = ws.Worksheets("CN_Data")
            ' Sets the shared AppStartup.ReportSheet to the CN_Data sheet and keeps its last data
            ' row index minus 2, which is compared with totamountnew at the end.
            Dim maxrow As Integer = AppStartup.ReportSheet.GetDataRange().BottomRowIndex - 2


            InitialMatchCount = 0

            Dim allzzero As Boolean = False
            ' DevExpress cell indexes are zero-based, so starting at 2 skips the first two sheet
            ' rows. Only the first row whose column 8 is not positive matters here, and only when
            ' ChkAllzero is False. If ChkAllzero is True, this loop changes nothing.
            For i = 2 To CN_Hdr_Maxrow
                Dim s As String = AppStartup.SummarySheet.Cells(i, 8).DisplayText
                If s Is Nothing Then
                    s = ""
                End If

                If Val(s) <= 0 Then
                    If ChkAllzero = False Or allzzero = True Then
                        ' If that row has blank columns 0 and 4, the loop just stops. Otherwise
                        ' _isTemplateLoaded is set to True, which later allows the
                        ' BuildExcelReport block to be appended.
                        If (AppStartup.SummarySheet.Cells(i, 0).DisplayText.Trim = "" And AppStartup.SummarySheet.Cells(i, 4).DisplayText.Trim = "") OrElse InitialMatchCount > CN_Hdr_Maxrow Then
                            Exit For
                        Else
                            _isTemplateLoaded = True
                            allzzero = True
                            Exit For
                        End If
                    End If
                End If
            Next

            ' This pass builds the output text; it stops at the first row whose columns 0 and 4
            ' are both blank.
            For i = 2 To CN_Hdr_Maxrow
                ' Because matchdeducteecode is passed ByVal, setting it here only changes the
                ' value later passed to BuildExcelReport.
                If Val(AppStartup.SummarySheet.Cells(i, 18).DisplayText & "") = 0 And Val(AppStartup.SummarySheet.Cells(i, 8).DisplayText & "") > 0 Then
                    matchdeducteecode = True
                End If

                If AppStartup.SummarySheet.Cells(i, 0).DisplayText.Trim = "" And AppStartup.SummarySheet.Cells(i, 4).DisplayText.Trim = "" Then
                    Exit For
                End If
                ' A row with a positive column 8 amount but a blank column 0 also ends the scan,
                ' so no later rows are output.
                If Val(TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 8).DisplayText)) > 0 Then
                    If Trim(AppStartup.SummarySheet.Cells(i, 0).DisplayText) = "" Then
                        Exit For
                    Else
                        ' Only rows whose column 18 equals challanSerial produce a line. With
                        ' challanSerial = 2, a row whose column 18 holds "2" matches.
                        If Val(AppStartup.SummarySheet.Cells(i, 18).DisplayText & "") = challanSerial Then

                            AppStartup.ShowWaitMessage(StringDecoder.ReadString(86221) & totamountnew & StringDecoder.ReadString(86244) & RowCounter.RecordNumber)

                            ' Every field except _salaryNoteTwentyFourText ends with
                            ' TextHelper.NewSheetCode(), so Invfilenm is joined directly to the
                            ' next field with no separator after it.
                            _salaryNoteTwentyOneText = RowCounter.RecordNumber & TextHelper.NewSheetCode()
                            _salaryNoteTwentyTwoText = StringDecoder.ReadString(961) & TextHelper.NewSheetCode()
                            _salaryNoteTwentyThreeText = totamount & TextHelper.NewSheetCode()
                            _salaryNoteTwentyFourText = Invfilenm
                            _salaryNoteTwentyFiveText = bankAmt & TextHelper.NewSheetCode()
                            _salaryNoteTwentySixText = StringDecoder.ReadString(29881) & TextHelper.NewSheetCode()
                            _salaryNoteTwentySevenText = "" & TextHelper.NewSheetCode()

                            _salaryNoteTwentyEightText = Trim(AppStartup.SummarySheet.Cells(i, 1).DisplayText) & TextHelper.NewSheetCode()
                            _salaryNoteTwentyNineText = "" & TextHelper.NewSheetCode()

                            _salaryNoteThirtyText = Trim(AppStartup.SummarySheet.Cells(i, 2).DisplayText) & TextHelper.NewSheetCode()
                            _salaryNoteThirtyOneText = "" & TextHelper.NewSheetCode()

                            ' Column 3 goes through PreAddZero with the argument 10 before it is
                            ' added.
                            _salaryNoteThirtyTwoText = PreAddZero(Trim(AppStartup.SummarySheet.Cells(i, 3).DisplayText), 10) & TextHelper.NewSheetCode()

                            ' The markers "#", "STD" and "Std" are stripped here, and they are
                            ' stripped again from the whole joined line before it is appended.
                            _salaryNoteThirtyThreeText = Replace(Replace(Replace(Trim(AppStartup.SummarySheet.Cells(i, 4).DisplayText), "#", ""), "STD", ""), "Std", "") & TextHelper.NewSheetCode()

                            _salaryNoteThirtyFourText = String.Format("{0}", AppStartup.SummarySheet.Cells(i, 10).DisplayText) & TextHelper.NewSheetCode()
                            _salaryNoteThirtyFiveText = String.Format("{0}", AppStartup.SummarySheet.Cells(i, 11).DisplayText) & TextHelper.NewSheetCode()
                            _salaryNoteThirtySixText = String.Format("{0}", AppStartup.SummarySheet.Cells(i, 12).DisplayText) & TextHelper.NewSheetCode()
                            _salaryNoteThirtySevenText = String.Format("{0}", AppStartup.SummarySheet.Cells(i, 13).DisplayText) & TextHelper.NewSheetCode()
                            _salaryNoteThirtyEightText = "" & TextHelper.NewSheetCode()
                            _salaryNoteThirtyNineText = String.Format("{0}", AppStartup.SummarySheet.Cells(i, 15).DisplayText) & TextHelper.NewSheetCode()
                            _salaryNoteFortyText = "" & TextHelper.NewSheetCode()
                            _salaryNoteFortyOneText = "" & TextHelper.NewSheetCode()
                            _salaryNoteFortyTwoText = String.Format("{0}", AppStartup.SummarySheet.Cells(i, 5).DisplayText) & TextHelper.NewSheetCode()

                            Dim fromDate, toDate As String
                            ' CDate throws if column 6 or column 14 cannot be read as a date. The
                            ' Catch block then runs and the function returns Nothing, which drops
                            ' any lines already built.
                            Dim dt As Date = CDate(AppStartup.SummarySheet.Cells(i, 6).DisplayText)
                            fromDate = dt.ToString(StringDecoder.ReadString(83842))
                            _salaryNoteFortyThreeText = Replace(Replace(Replace(fromDate, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.NewSheetCode()
                            dt = CDate(AppStartup.SummarySheet.Cells(i, 14).DisplayText)
                            toDate = dt.ToString(StringDecoder.ReadString(83842))
                            _salaryNoteFortyFourText = Replace(Replace(Replace(toDate, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.NewSheetCode()
                            _salaryNoteFortyFiveText = "" & TextHelper.NewSheetCode()
                            _salaryNoteFortySixText = String.Format(StringDecoder.ReadString(86284), AppStartup.SummarySheet.Cells(i, 8).DisplayText) & TextHelper.NewSheetCode()
                            _salaryNoteFortySevenText = "" & TextHelper.NewSheetCode()

                            ' When AppStartup.VersionText parses above 2012, this field is left
                            ' blank; otherwise it takes column 7.
                            If CDbl(AppStartup.VersionText) > 2012 Then
                                _salaryNoteFortyEightText = "" & TextHelper.NewSheetCode()
                            Else
                                _salaryNoteFortyEightText = Trim(AppStartup.SummarySheet.Cells(i, 7).DisplayText) & TextHelper.NewSheetCode()
                            End If

                            _salaryNoteFortyNineText = "" & TextHelper.NewSheetCode()
                            _salaryNoteFiftyText = Trim(AppStartup.SummarySheet.Cells(i, 19).DisplayText) & TextHelper.NewSheetCode()
                            _salaryNoteFiftyOneText = "" & TextHelper.NewSheetCode()
                            _salaryNoteFiftyTwoText = "" & TextHelper.NewSheetCode()
                            ' This empty value is always replaced by one of the two branches
                            ' below.
                            _salaryNoteFiftyThreeText = ""

                            ' Below 2013, the section fields are blank. From 2013 on, the section
                            ' code comes from getSectionCodeFY2013 applied to column 0, and
                            ' SectionTitle comes from column 20.
                            If CDbl(AppStartup.VersionText) < 2013 Then
                                _salaryNoteFiftyThreeText = "" & TextHelper.NewSheetCode()
                                SectionTitle = "" & TextHelper.NewSheetCode()
                                _salaryNoteFiftyFiveText = "" & TextHelper.NewSheetCode()
                                _salaryNoteFiftySixText = "" & TextHelper.NewSheetCode()
                                _salaryNoteFiftySevenText = "" & TextHelper.NewSheetCode()
                                _salaryNoteFiftyEightText = "" & TextHelper.NewSheetCode()
                            Else
                                _salaryNoteFiftyThreeText = Trim(getSectionCodeFY2013(AppStartup.SummarySheet.Cells(i, 0).DisplayText)) & TextHelper.NewSheetCode()
                                SectionTitle = Trim(AppStartup.SummarySheet.Cells(i, 20).DisplayText) & TextHelper.NewSheetCode()
                                _salaryNoteFiftyFiveText = "" & TextHelper.NewSheetCode()
                                _salaryNoteFiftySixText = "" & TextHelper.NewSheetCode()
                                _salaryNoteFiftySevenText = "" & TextHelper.NewSheetCode()
                                _salaryNoteFiftyEightText = "" & TextHelper.NewSheetCode()
                            End If

                            _salaryNoteFiftyNineText = "" & TextHelper.NewSheetCode()
                            _salaryNoteSixtyText = "" & TextHelper.NewSheetCode()
                            _salaryNoteSixtyOneText = "" & TextHelper.NewSheetCode()
                            _salaryNoteSixtyTwoText = "" & TextHelper.NewSheetCode()

                            ' Joins the 42 field values in a fixed order, with SectionTitle in the
                            ' fifty-fourth position, strips the three markers, and ends the line
                            ' with a newline. Because the fields are shared form state, each
                            ' matching row overwrites the values of the row before.
                            xstr.Append(AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(_salaryNoteTwentyOneText & _salaryNoteTwentyTwoText & _salaryNoteTwentyThreeText & _salaryNoteTwentyFourText &
                                _salaryNoteTwentyFiveText & _salaryNoteTwentySixText & _salaryNoteTwentySevenText & _salaryNoteTwentyEightText &
                                _salaryNoteTwentyNineText & _salaryNoteThirtyText & _salaryNoteThirtyOneText & _salaryNoteThirtyTwoText &
                                _salaryNoteThirtyThreeText & _salaryNoteThirtyFourText & _salaryNoteThirtyFiveText & _salaryNoteThirtySixText &
                                _salaryNoteThirtySevenText & _salaryNoteThirtyEightText & _salaryNoteThirtyNineText & _salaryNoteFortyText &
                                _salaryNoteFortyOneText & _salaryNoteFortyTwoText & _salaryNoteFortyThreeText & _salaryNoteFortyFourText &
                                _salaryNoteFortyFiveText & _salaryNoteFortySixText & _salaryNoteFortySevenText & _salaryNoteFortyEightText &
                                _salaryNoteFortyNineText & _salaryNoteFiftyText & _salaryNoteFiftyOneText & _salaryNoteFiftyTwoText &
                                _salaryNoteFiftyThreeText & SectionTitle & _salaryNoteFiftyFiveText & _salaryNoteFiftySixText &
                                _salaryNoteFiftySevenText & _salaryNoteFiftyEightText & _salaryNoteFiftyNineText & _salaryNoteSixtyText &
                                _salaryNoteSixtyOneText & _salaryNoteSixtyTwoText, "#", ""), "STD", ""), "Std", "") & Environment.NewLine)

                            ' RowCounter.ErrorFlag is counted across calls. Whether it is still
                            ' zero decides how _excessAmount is set before the final report block.
                            If CDbl(AppStartup.VersionText) > 2012 And totamountnew = AppStartup.TaxRate - 2 Then
                                RowCounter.ErrorFlag = RowCounter.ErrorFlag + 1
                            End If

                            ' Example: lastLineNumber = 10 with three matching rows. Lines are
                            ' numbered 11, 12 and 13, RecordNumber ends at 14, bankAmt ends at 4,
                            ' and _excessAmount becomes 4.
                            RowCounter.RecordNumber = RowCounter.RecordNumber + 1
                            bankAmt = bankAmt + 1

                            _excessAmount = bankAmt
                        End If
                    End If
                End If
            Next

            ' The report block is appended only when _isTemplateLoaded is True, VersionText parses
            ' above 2012, and the file-name number equals maxrow. It receives the next
            ' RecordNumber so its lines continue the numbering.
            If _isTemplateLoaded And CDbl(AppStartup.VersionText) > 2012 And totamountnew = maxrow Then
                ' If no error was counted, _excessAmount is reset to 1, so BuildExcelReport
                ' receives 1 instead of the matching-row count plus one.
                If RowCounter.ErrorFlag = 0 Then
                    _excessAmount = 1
                End If
                AppStartup.WriteLog(StringDecoder.ReadString(33917), "fnSheet4Challan", StringDecoder.ReadString(86355))
                xstr.Append(BuildExcelReport(_excessAmount, 11111, totamount, Invfilenm, RowCounter.RecordNumber, matchdeducteecode, ChkAllzero))
            End If

            ' Assigning to the function name sets the return value. The Catch path never assigns
            ' it, so after an exception the function returns Nothing.
            BuildReportText2 = xstr.ToString()
        Catch ee As Exception
            MsgBox(RowCounter.RecordNumber)
            AppStartup.CloseWaitMessage()
            ' The value i + 1 converts the zero-based row index into the sheet's one-based row
            ' number in the log entry.
            AppStartup.WriteLog(ee, "fnSheet4Challan", "Error While Executing for Empcode: " & (i + 1) & "")
            MsgBox(ee.Message.ToString)
        End Try
    End Function

End Class
