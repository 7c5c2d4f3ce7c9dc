' Serialises a salary-note export for a set of lines into one delimited text block. Each line
' produces one header row, followed by detail rows taken from the form's Sections array.
' BuildExportText reads the worksheet, the startup settings and form fields, and writes serial and
' grouping values back into each Sections entry it emits. The serial number and the nature counter
' run across the whole call, so all rows are numbered continuously from StartSrno. The layout
' depends on AppStartup.VersionText parsed as a number and on whether AppStartup.DownloadUrl
' equals a decoded constant.
Imports System.Text
Imports Activation

Partial Public Class Frm_ExcelUtility
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' FLINE is the number of header rows, and SEC needs at least FLINE entries because row i reads
	''' SEC(i - 1). StartSrno and CountNature are passed by value, so the caller's copies are not
	''' advanced. Apart from the three fields this method assigns, each Sections entry must already
	''' hold every field read here.
	''' </summary>
	Private Function BuildExportText(ByVal FLINE As Double, ByRef SEC As String(), Optional ByVal StartSrno As Double = 0, Optional ByVal CountNature As Double = 0, Optional ByVal billno As String = "", Optional ByVal billdate As String = "") As String
		' A statement that throws is skipped and execution continues with the next one. A field
		' whose expression fails therefore keeps its value from the previous row, or stays Nothing
		' (empty when concatenated) on the first row.
		On Error Resume Next
		Dim FS As Scripting.FileSystemObject = New Scripting.FileSystemObject
		Dim s1 As Object
		Dim s2 As Object
		Dim s3 As Object
		Dim s4 As Object
		Dim s5 As Object
		Dim s6 As Object
		Dim s7 As Object
		Dim s8 As Object
		Dim s9 As Object
		Dim s10 As Object
		Dim s11 As Object
		Dim s12 As Object
		Dim s13 As Object
		Dim s14 As Object
		Dim s15 As Object
		Dim s16 As Object
		Dim s17 As Object
		Dim s18 As Object
		Dim s19 As Object
		Dim s20 As Object
		Dim s21 As Object
		Dim s22 As Object
		Dim s23 As Object
		Dim s24 As Object
		Dim s25 As Object
		Dim s26 As Object
		Dim s27 As Object
		Dim s28 As Object
		Dim s29 As Object
		Dim s30 As Object
		Dim s31 As Object
		Dim s32 As Object
		Dim s33 As Object
		Dim s34 As Object
		Dim s35 As Object
		Dim i As Double
		Dim j As Double
		Dim f7a As String
		Dim SSRNO As Double
		Dim sb As New StringBuilder


		' With FLINE of 0 or less the loop body never runs and an empty string is returned.
		For i = 1 To FLINE
			' Each field carries its own trailing delimiter, so a header row is a plain
			' concatenation and ends with a delimiter before its newline.
			s1 = StartSrno & TextHelper.Row_Field_Delimeter()
			s2 = StringDecoder.ReadString(927) & TextHelper.Row_Field_Delimeter()
			s3 = billdate & TextHelper.Row_Field_Delimeter()
			s4 = CountNature & TextHelper.Row_Field_Delimeter()
			' The fifth field is the number of Sections entries that CountMatchingSections reports
			' for this line's section name.
			s5 = CountMatchingSections(SEC(i - 1)) & TextHelper.Row_Field_Delimeter()
			s6 = StringDecoder.ReadString(958) & TextHelper.Row_Field_Delimeter()
			' Fields 7 to 17 are always empty in the header row.
			s7 = "" & TextHelper.Row_Field_Delimeter()
			s8 = "" & TextHelper.Row_Field_Delimeter()
			s9 = "" & TextHelper.Row_Field_Delimeter()
			s10 = "" & TextHelper.Row_Field_Delimeter()
			s11 = "" & TextHelper.Row_Field_Delimeter()
			s12 = "" & TextHelper.Row_Field_Delimeter()
			s13 = "" & TextHelper.Row_Field_Delimeter()
			s14 = "" & TextHelper.Row_Field_Delimeter()
			s15 = "" & TextHelper.Row_Field_Delimeter()
			s16 = "" & TextHelper.Row_Field_Delimeter()
			s17 = "" & TextHelper.Row_Field_Delimeter()

			' This chooses between two modes. On a match, field 18 comes from the export file's
			' code label and every Sections entry is emitted below. Otherwise, field 18 comes from
			' a worksheet date and only the Sections entries matching SEC(i - 1) are emitted.
			If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
				' The trimmed label is formatted with a decoded format string, then five decoded
				' substrings are stripped one after another by replacing each with an empty
				' string.
				s18 = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(Format(Trim(GetCodeLabel(_exportFilePath)), StringDecoder.ReadString(83842)), StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), ""), StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(83862), "") & TextHelper.Row_Field_Delimeter()
				s19 = "" & TextHelper.Row_Field_Delimeter()
				s20 = "" & TextHelper.Row_Field_Delimeter()
				' Field 21 is filled only for versions below 2013; from 2013 on it is empty.
				If CDbl(AppStartup.VersionText) < 2013 Then
					' The deductor type code for worksheet cell (15, 1) is compared against eight
					' decoded codes. A match selects the first decoded result, and any other code
					' selects the second. Or does not short-circuit, so the lookup runs once per
					' comparison.
					s21 = IIf(Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(49354) Or Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(29797) Or Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(29837) Or Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(34674) Or Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(49374) Or Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(34641) Or Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(35637) Or Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(35727), StringDecoder.ReadString(59304), StringDecoder.ReadString(59297)) & TextHelper.Row_Field_Delimeter()
				Else
					s21 = "" & TextHelper.Row_Field_Delimeter()
				End If
			Else
				' The displayed text of cell (30, 1) is parsed with CDate, formatted with the same
				' decoded format, and stripped of three decoded substrings. Text that is not a
				' date throws and leaves s18 unchanged.
				s18 = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(CDate(AppStartup.DataSheet.Cells(30, 1).DisplayText).ToString(StringDecoder.ReadString(83842)), StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.Row_Field_Delimeter()
				s19 = "" & TextHelper.Row_Field_Delimeter()
				s20 = "" & TextHelper.Row_Field_Delimeter()
				' This is the same split as in the other mode, written as "above 2012": versions
				' up to 2012 get the trimmed section code for this line's section name.
				If CDbl(AppStartup.VersionText) > 2012 Then
					s21 = "" & TextHelper.Row_Field_Delimeter()
				Else
					s21 = Trim(GetSectionCode(SEC(i - 1))) & TextHelper.Row_Field_Delimeter()
				End If
			End If

			' Fields 22 to 35 all hold the same trimmed decoded constant, except field 28, which
			' is empty.
			s22 = Trim(StringDecoder.ReadString(1013)) & TextHelper.Row_Field_Delimeter()
			s23 = Trim(StringDecoder.ReadString(1013)) & TextHelper.Row_Field_Delimeter()
			s24 = Trim(StringDecoder.ReadString(1013)) & TextHelper.Row_Field_Delimeter()
			s25 = Trim(StringDecoder.ReadString(1013)) & TextHelper.Row_Field_Delimeter()
			s26 = Trim(StringDecoder.ReadString(1013)) & TextHelper.Row_Field_Delimeter()
			s27 = Trim(StringDecoder.ReadString(1013)) & TextHelper.Row_Field_Delimeter()
			s28 = "" & TextHelper.Row_Field_Delimeter()
			s29 = Trim(StringDecoder.ReadString(1013)) & TextHelper.Row_Field_Delimeter()
			s30 = Trim(StringDecoder.ReadString(1013)) & TextHelper.Row_Field_Delimeter()
			s31 = Trim(StringDecoder.ReadString(1013)) & TextHelper.Row_Field_Delimeter()
			s32 = Trim(StringDecoder.ReadString(1013)) & TextHelper.Row_Field_Delimeter()
			s33 = Trim(StringDecoder.ReadString(1013)) & TextHelper.Row_Field_Delimeter()
			s34 = Trim(StringDecoder.ReadString(1013)) & TextHelper.Row_Field_Delimeter()
			s35 = Trim(StringDecoder.ReadString(1013)) & TextHelper.Row_Field_Delimeter()
			' The trailing header fields are form-level and are overwritten on every row, so after
			' the call they hold the last row's values.
			_salaryNoteFifteenText = "" & TextHelper.Row_Field_Delimeter()
			_salaryNoteSixteenText = "" & TextHelper.Row_Field_Delimeter()
			_salaryNoteSeventeenText = "" & TextHelper.Row_Field_Delimeter()
			_salaryNoteEighteenText = ""
			' Above 2011 the eighteenth trailing field carries the decoded constant; at 2011 or
			' below it is only a delimiter.
			If CDbl(AppStartup.VersionText) > 2011 Then
				_salaryNoteEighteenText = Trim(StringDecoder.ReadString(1013)) & TextHelper.Row_Field_Delimeter()
				_salaryNoteNineteenText = "" & TextHelper.Row_Field_Delimeter()
			Else
				_salaryNoteEighteenText = "" & TextHelper.Row_Field_Delimeter()
				_salaryNoteNineteenText = "" & TextHelper.Row_Field_Delimeter()
			End If

			' Above 2011 the row includes _salaryNoteNineteenText. The ElseIf is reached only for
			' versions above 2010 up to 2011, and there the row stops after
			' _salaryNoteEighteenText. At 2010 or below neither branch runs, so no header row is
			' written, but detail rows still follow.
			If CDbl(AppStartup.VersionText) > 2011 Then
				sb.Append(s1 & s2 & s3 & s4 & s5 & s6 & s7 & s8 & s9 & s10 & s11 & s12 & s13 & s14 & s15 & s16 & s17 & s18 & s19 & s20 & s21 & s22 & s23 & s24 & s25 & s26 & s27 & s28 & s29 & s30 & s31 & s32 & s33 & s34 & s35 & _salaryNoteFifteenText & _salaryNoteSixteenText & _salaryNoteSeventeenText & _salaryNoteEighteenText & _salaryNoteNineteenText & System.Environment.NewLine)
			ElseIf CDbl(AppStartup.VersionText) > 2010 And CDbl(AppStartup.VersionText) < 2013 Then
				sb.Append(s1 & s2 & s3 & s4 & s5 & s6 & s7 & s8 & s9 & s10 & s11 & s12 & s13 & s14 & s15 & s16 & s17 & s18 & s19 & s20 & s21 & s22 & s23 & s24 & s25 & s26 & s27 & s28 & s29 & s30 & s31 & s32 & s33 & s34 & s35 & _salaryNoteFifteenText & _salaryNoteSixteenText & _salaryNoteSeventeenText & _salaryNoteEighteenText & System.Environment.NewLine)
			End If

			' SSRNO numbers the detail rows within this header and restarts at 1 for each line,
			' while StartSrno keeps counting across the whole output.
			SSRNO = 0
			If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
				' In this mode every Sections entry is written under each header, whatever SEC
				' holds.
				For j = 0 To UBound(Sections)
					SSRNO = SSRNO + 1
					StartSrno = StartSrno + 1
					' The serial, the nature counter and the in-group position are stored in the
					' shared Sections entry before its row is built, so each entry keeps the last
					' values written to it.
					Sections(j)._salaryNoteTwentyOneText = StartSrno & TextHelper.Row_Field_Delimeter()
					Sections(j)._salaryNoteTwentyFourText = CountNature & TextHelper.Row_Field_Delimeter()
					Sections(j)._salaryNoteTwentyFiveText = SSRNO & TextHelper.Row_Field_Delimeter()
					' The detail row is the entry's fields in fixed order, with SectionTitle in
					' the slot between _salaryNoteFiftyThreeText and _salaryNoteFiftyFiveText.
					f7a = Sections(j)._salaryNoteTwentyOneText & Sections(j)._salaryNoteTwentyTwoText & Sections(j)._salaryNoteTwentyThreeText & Sections(j)._salaryNoteTwentyFourText & Sections(j)._salaryNoteTwentyFiveText & Sections(j)._salaryNoteTwentySixText & Sections(j)._salaryNoteTwentySevenText & Sections(j)._salaryNoteTwentyEightText & Sections(j)._salaryNoteTwentyNineText & Sections(j)._salaryNoteThirtyText & Sections(j)._salaryNoteThirtyOneText & Sections(j)._salaryNoteThirtyTwoText & Sections(j)._salaryNoteThirtyThreeText & Sections(j)._salaryNoteThirtyFourText & Sections(j)._salaryNoteThirtyFiveText
					f7a = f7a & Sections(j)._salaryNoteThirtySixText & Sections(j)._salaryNoteThirtySevenText & Sections(j)._salaryNoteThirtyEightText & Sections(j)._salaryNoteThirtyNineText & Sections(j)._salaryNoteFortyText & Sections(j)._salaryNoteFortyOneText & Sections(j)._salaryNoteFortyTwoText & Sections(j)._salaryNoteFortyThreeText & Sections(j)._salaryNoteFortyFourText & Sections(j)._salaryNoteFortyFiveText & Sections(j)._salaryNoteFortySixText & Sections(j)._salaryNoteFortySevenText & Sections(j)._salaryNoteFortyEightText & Sections(j)._salaryNoteFortyNineText & Sections(j)._salaryNoteFiftyText
					f7a = f7a & Sections(j)._salaryNoteFiftyOneText & Sections(j)._salaryNoteFiftyTwoText & Sections(j)._salaryNoteFiftyThreeText & Sections(j).SectionTitle & Sections(j)._salaryNoteFiftyFiveText & Sections(j)._salaryNoteFiftySixText & Sections(j)._salaryNoteFiftySevenText & Sections(j)._salaryNoteFiftyEightText & Sections(j)._salaryNoteFiftyNineText & Sections(j)._salaryNoteSixtyText & Sections(j)._salaryNoteSixtyOneText & Sections(j)._salaryNoteSixtyTwoText & System.Environment.NewLine
					sb.Append(f7a)
				Next j
			Else
				For j = 0 To UBound(Sections)
					' The match ignores case and surrounding spaces. A line whose name matches no
					' entry gets a header row and no detail rows.
					If UCase(Trim(SEC(i - 1))) = UCase(Trim(Sections(j).DefaultSectionName)) Then
						SSRNO = SSRNO + 1
						StartSrno = StartSrno + 1
						Sections(j)._salaryNoteTwentyOneText = StartSrno & TextHelper.Row_Field_Delimeter()
						Sections(j)._salaryNoteTwentyFourText = CountNature & TextHelper.Row_Field_Delimeter()
						Sections(j)._salaryNoteTwentyFiveText = SSRNO & TextHelper.Row_Field_Delimeter()
						f7a = Sections(j)._salaryNoteTwentyOneText & Sections(j)._salaryNoteTwentyTwoText & Sections(j)._salaryNoteTwentyThreeText & Sections(j)._salaryNoteTwentyFourText & Sections(j)._salaryNoteTwentyFiveText & Sections(j)._salaryNoteTwentySixText & Sections(j)._salaryNoteTwentySevenText & Sections(j)._salaryNoteTwentyEightText & Sections(j)._salaryNoteTwentyNineText & Sections(j)._salaryNoteThirtyText & Sections(j)._salaryNoteThirtyOneText & Sections(j)._salaryNoteThirtyTwoText & Sections(j)._salaryNoteThirtyThreeText & Sections(j)._salaryNoteThirtyFourText & Sections(j)._salaryNoteThirtyFiveText
						f7a = f7a & Sections(j)._salaryNoteThirtySixText & Sections(j)._salaryNoteThirtySevenText & Sections(j)._salaryNoteThirtyEightText & Sections(j)._salaryNoteThirtyNineText & Sections(j)._salaryNoteFortyText & Sections(j)._salaryNoteFortyOneText & Sections(j)._salaryNoteFortyTwoText & Sections(j)._salaryNoteFortyThreeText & Sections(j)._salaryNoteFortyFourText & Sections(j)._salaryNoteFortyFiveText & Sections(j)._salaryNoteFortySixText & Sections(j)._salaryNoteFortySevenText & Sections(j)._salaryNoteFortyEightText & Sections(j)._salaryNoteFortyNineText & Sections(j)._salaryNoteFiftyText
						f7a = f7a & Sections(j)._salaryNoteFiftyOneText & Sections(j)._salaryNoteFiftyTwoText & Sections(j)._salaryNoteFiftyThreeText & Sections(j).SectionTitle & Sections(j)._salaryNoteFiftyFiveText & Sections(j)._salaryNoteFiftySixText & Sections(j)._salaryNoteFiftySevenText & Sections(j)._salaryNoteFiftyEightText & Sections(j)._salaryNoteFiftyNineText & Sections(j)._salaryNoteSixtyText & Sections(j)._salaryNoteSixtyOneText & Sections(j)._salaryNoteSixtyTwoText & System.Environment.NewLine
						sb.Append(f7a)
					End If
				Next j
			End If
			' The serial advances once more after the group so the next header gets its own
			' number. For example, with StartSrno 0 and two matching sections, the header gets 0,
			' the detail rows get 1 and 2, and the next header gets 3, while CountNature moves
			' from 0 to 1.
			StartSrno = StartSrno + 1
			CountNature = CountNature + 1

		Next i

		' The output order is a header, then its detail rows, then the next header, each row
		' ending in Environment.NewLine.
		Return sb.ToString()

	End Function

End Class
