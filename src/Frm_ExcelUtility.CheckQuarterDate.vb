' Checks one summary-sheet cell as a date and flags it in red when it fails. A particular known
' fill color is first reset to white. The cell's trimmed, upper-cased display text is then stored
' in the shared _cellText field and tested in order: text that is not a date, text dated after the
' current time, and otherwise text dated before a bound built from a data-sheet cell and
' AppStartup.VersionText. Each failure is reported through AddErrorListItem, and
' AppStartup.DownloadUrl decides the arguments passed and whether groupBox2 is shown.
Imports DevExpress.Spreadsheet
Imports Activation

Partial Public Class Frm_ExcelUtility
	Inherits Form

	Public Sub CheckQuarterDate(r As Double, c As Double)
		' Any statement that raises an error is skipped and execution resumes at the next one, so
		' no exception reaches the caller.
		On Error Resume Next
		' CInt rounds the Double coordinates to the nearest integer, with halves going to the even
		' one, so 2.5 becomes 2 and 3.5 becomes 4. DevExpress Cells indexes rows and columns from
		' zero.
		If AppStartup.SummarySheet.Cells(CInt(r), CInt(c)).FillColor.ToKnownColor().ToString().ToUpper() = StringDecoder.ReadString(34634) Then
			AppStartup.SummarySheet.Cells(CInt(r), CInt(c)).FillColor = Color.White
		End If
		' _cellText is a class field that is overwritten on every call, and the date checks below
		' read it instead of a local copy.
		_cellText = UCase(Trim(AppStartup.SummarySheet.Cells(CInt(r), CInt(c)).DisplayText.ToString()))
		' IsDate only accepts text that parses as a date, so a blank cell fails here and is
		' flagged red.
		If Not IsDate(_cellText) Then
			AppStartup.SummarySheet.Cells(CInt(r), CInt(c)).FillColor = Color.Red
			' The reporting splits three ways on DownloadUrl. Only the first case shows groupBox2,
			' and the second passes a different first argument to AddErrorListItem.
			If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
				groupBox2.Visible = True
				AppStartup.SummarySheet.Cells(CInt(r), CInt(c)).FillColor = Color.Red
				' Row r is passed as r + 1 because the sheet index starts at zero, so r = 4 is
				' reported as row 5. The A1 reference lets the user locate the cell.
				AddErrorListItem(StringDecoder.ReadString(51440), CInt(r + 1), AppStartup.SummarySheet.Cells(CInt(r), CInt(c)).DisplayText.ToString(), StringDecoder.ReadString(80308), AppStartup.SummarySheet.Cells(CInt(r), CInt(c)).GetReferenceA1().ToString(), StringDecoder.ReadString(21330))
			ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
				AppStartup.SummarySheet.Cells(CInt(r), CInt(c)).FillColor = Color.Red
				AddErrorListItem(StringDecoder.ReadString(30733), CInt(r + 1), AppStartup.SummarySheet.Cells(CInt(r), CInt(c)).DisplayText.ToString(), StringDecoder.ReadString(80308), AppStartup.SummarySheet.Cells(CInt(r), CInt(c)).GetReferenceA1().ToString(), StringDecoder.ReadString(21330))
			Else
				AppStartup.SummarySheet.Cells(CInt(r), CInt(c)).FillColor = Color.Red
				' Outside the two DownloadUrl cases, column index 6 gets its own message argument
				' and every other column shares one.
				If c = 6 Then
					AddErrorListItem(StringDecoder.ReadString(51440), CInt(r + 1), AppStartup.SummarySheet.Cells(CInt(r), CInt(c)).DisplayText.ToString(), StringDecoder.ReadString(69668), AppStartup.SummarySheet.Cells(CInt(r), CInt(c)).GetReferenceA1().ToString(), StringDecoder.ReadString(21330))
				Else
					AddErrorListItem(StringDecoder.ReadString(51440), CInt(r + 1), AppStartup.SummarySheet.Cells(CInt(r), CInt(c)).DisplayText.ToString(), StringDecoder.ReadString(74812), AppStartup.SummarySheet.Cells(CInt(r), CInt(c)).GetReferenceA1().ToString(), StringDecoder.ReadString(21330))
				End If
			End If

		ElseIf DateDiff(StringDecoder.ReadString(65182), DateTime.Now, _cellText) > 0 Then
			' This branch runs when DateDiff from the current time to the cell's date is positive
			' for the given interval, meaning the date lies ahead of now.
			AppStartup.SummarySheet.Cells(CInt(r), CInt(c)).FillColor = Color.Red
			If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
				groupBox2.Visible = True
				AppStartup.SummarySheet.Cells(CInt(r), CInt(c)).FillColor = Color.Red
				AddErrorListItem(StringDecoder.ReadString(51440), CInt(r + 1), AppStartup.SummarySheet.Cells(CInt(r), CInt(c)).DisplayText.ToString(), StringDecoder.ReadString(80308), AppStartup.SummarySheet.Cells(CInt(r), CInt(c)).GetReferenceA1().ToString(), StringDecoder.ReadString(21330))
			ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
				AppStartup.SummarySheet.Cells(CInt(r), CInt(c)).FillColor = Color.Red
				' Unlike the not-a-date case, this branch passes a different message argument than
				' the first DownloadUrl case.
				AddErrorListItem(StringDecoder.ReadString(30733), CInt(r + 1), AppStartup.SummarySheet.Cells(CInt(r), CInt(c)).DisplayText.ToString(), StringDecoder.ReadString(74812), AppStartup.SummarySheet.Cells(CInt(r), CInt(c)).GetReferenceA1().ToString(), StringDecoder.ReadString(21330))
			Else
				AppStartup.SummarySheet.Cells(CInt(r), CInt(c)).FillColor = Color.Red
				If c = 6 Then
					AddErrorListItem(StringDecoder.ReadString(51440), CInt(r + 1), AppStartup.SummarySheet.Cells(CInt(r), CInt(c)).DisplayText.ToString(), StringDecoder.ReadString(69668), AppStartup.SummarySheet.Cells(CInt(r), CInt(c)).GetReferenceA1().ToString(), StringDecoder.ReadString(21330))
				Else
					AddErrorListItem(StringDecoder.ReadString(51440), CInt(r + 1), AppStartup.SummarySheet.Cells(CInt(r), CInt(c)).DisplayText.ToString(), StringDecoder.ReadString(74812), AppStartup.SummarySheet.Cells(CInt(r), CInt(c)).GetReferenceA1().ToString(), StringDecoder.ReadString(21330))
				End If

			End If
		Else
			Dim RngQuarter As String
			Dim RngQuarter2 As String
			' The zero-based cell (31, 1) of the data sheet is read three times with the same
			' normalization. It is compared against three values to pick the prefixes of the two
			' bound strings.
			If UCase(Trim(AppStartup.DataSheet.Cells(31, 1).DisplayText.ToString())) = StringDecoder.ReadString(14957) Then
				RngQuarter = StringDecoder.ReadString(31699) & AppStartup.VersionText
				RngQuarter2 = StringDecoder.ReadString(31686) & AppStartup.VersionText
			ElseIf UCase(Trim(AppStartup.DataSheet.Cells(31, 1).DisplayText.ToString())) = StringDecoder.ReadString(14988) Then
				RngQuarter = StringDecoder.ReadString(31734) & AppStartup.VersionText
				RngQuarter2 = StringDecoder.ReadString(31721) & AppStartup.VersionText
			ElseIf UCase(Trim(AppStartup.DataSheet.Cells(31, 1).DisplayText.ToString())) = StringDecoder.ReadString(15019) Then
				RngQuarter = StringDecoder.ReadString(31760) & AppStartup.VersionText
				RngQuarter2 = StringDecoder.ReadString(31747) & AppStartup.VersionText
			Else
				' In VB, + binds tighter than &, so Val is incremented before the concatenation. A
				' VersionText of "41" appends 42.
				RngQuarter = StringDecoder.ReadString(31786) & Val(AppStartup.VersionText) + 1
				RngQuarter2 = StringDecoder.ReadString(31773) & Val(AppStartup.VersionText) + 1
			End If
			If AppStartup.DownloadUrl <> StringDecoder.ReadString(18055) Then
				' The bound string is converted to a date for DateDiff. A negative result means
				' the cell's date falls before RngQuarter, and that case is flagged in red.
				If DateDiff(StringDecoder.ReadString(65182), RngQuarter, _cellText) < 0 Then
					AppStartup.SummarySheet.Cells(CInt(r), CInt(c)).FillColor = Color.Red
					If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
						groupBox2.Visible = True
						AppStartup.SummarySheet.Cells(CInt(r), CInt(c)).FillColor = Color.Red
						AddErrorListItem(StringDecoder.ReadString(51440), CInt(r + 1), AppStartup.SummarySheet.Cells(CInt(r), CInt(c)).DisplayText.ToString(), StringDecoder.ReadString(80308), AppStartup.SummarySheet.Cells(CInt(r), CInt(c)).GetReferenceA1().ToString(), StringDecoder.ReadString(21330))
					ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
						AppStartup.SummarySheet.Cells(CInt(r), CInt(c)).FillColor = Color.Red
						AddErrorListItem(StringDecoder.ReadString(30733), CInt(r + 1), AppStartup.SummarySheet.Cells(CInt(r), CInt(c)).DisplayText.ToString(), StringDecoder.ReadString(74812), AppStartup.SummarySheet.Cells(CInt(r), CInt(c)).GetReferenceA1().ToString(), StringDecoder.ReadString(21330))
					Else
						AppStartup.SummarySheet.Cells(CInt(r), CInt(c)).FillColor = Color.Red
						If c = 6 Then
							AddErrorListItem(StringDecoder.ReadString(51440), CInt(r + 1), AppStartup.SummarySheet.Cells(CInt(r), CInt(c)).DisplayText.ToString(), StringDecoder.ReadString(69668), AppStartup.SummarySheet.Cells(CInt(r), CInt(c)).GetReferenceA1().ToString(), StringDecoder.ReadString(21330))
						Else
							AddErrorListItem(StringDecoder.ReadString(51440), CInt(r + 1), AppStartup.SummarySheet.Cells(CInt(r), CInt(c)).DisplayText.ToString(), StringDecoder.ReadString(74812), AppStartup.SummarySheet.Cells(CInt(r), CInt(c)).GetReferenceA1().ToString(), StringDecoder.ReadString(21330))
						End If
					End If
				End If
			Else
				If DateDiff(StringDecoder.ReadString(65182), RngQuarter, _cellText) >= 0 And DateDiff(StringDecoder.ReadString(65182), RngQuarter2, _cellText) <= 0 Then
				End If
			End If
		End If
	End Sub
End Class
