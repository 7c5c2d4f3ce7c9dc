' Validates individual cells of the summary worksheet, marking failures with a red fill and
' recording each one through AddErrorListItem with the one-based row, the cell text, an error key
' and the cell's A1 reference. The quarter date check builds a start and end date from the quarter
' label in the data sheet (row 31, column 1) and AppStartup.VersionText, then tests the cell
' against that window. The two PAN checks apply only to rows whose code in a fixed column is P2AA,
' P2AD or P2AE. All checks share AppStartup.SummarySheet, and the date check also writes the
' _cellText field.
Imports DevExpress.Spreadsheet

Imports MySql.Data.MySqlClient
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Sub CheckQTRDateDeductee(r As Double, c As Double)
        ' Any runtime error, such as a failed date comparison, skips to the next statement rather
        ' than stopping the check.
        On Error Resume Next
        ' Clears a red fill left by an earlier run so the cell is judged afresh; other fill
        ' colours are kept.
        If AppStartup.SummarySheet.Cells(r, c).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then AppStartup.SummarySheet.Cells(r, c).FillColor = Color.White

        _cellText = UCase(Trim(AppStartup.SummarySheet.Cells(r, c).DisplayText.ToString))
        If IsDate(_cellText) = False Then
            AppStartup.SummarySheet.Cells(r, c).FillColor = Color.Red
            If AppStartup.DownloadUrl = "Yes" Then
                ' Cells(r, c) is zero-based in DevExpress, so r + 1 reports the row number the
                ' user sees.
                AddErrorListItem("", r + 1, AppStartup.SummarySheet.Cells(r, c).DisplayText.ToString, "Q1date", AppStartup.SummarySheet.Cells(r, c).GetReferenceA1.ToString, "")
            Else
                AddErrorListItem("", r + 1, AppStartup.SummarySheet.Cells(r, c).DisplayText.ToString, "Q1date", AppStartup.SummarySheet.Cells(r, c).GetReferenceA1.ToString, "")
            End If

        Else
            ' The window is chosen by the quarter label; any label other than QUARTER1 to QUARTER3
            ' falls to the last branch.
            Dim Q1Start, Q1End As String
            If UCase(Trim(AppStartup.DataSheet.Cells(31, 1).DisplayText.ToString)) = "QUARTER1" Then

                Q1Start = "1-APR-" & AppStartup.VersionText
                Q1End = "30-JUN-" & AppStartup.VersionText

            ElseIf UCase(Trim(AppStartup.DataSheet.Cells(31, 1).DisplayText.ToString)) = "QUARTER2" Then

                Q1Start = "1-JUL-" & AppStartup.VersionText
                Q1End = "30-SEP-" & AppStartup.VersionText

            ElseIf UCase(Trim(AppStartup.DataSheet.Cells(31, 1).DisplayText.ToString)) = "QUARTER3" Then

                Q1Start = "1-OCT-" & AppStartup.VersionText
                Q1End = "31-DEC-" & AppStartup.VersionText

            Else
                ' The January to March window adds one to the numeric value of VersionText, so it
                ' falls in the following year.
                Q1Start = "1-JAN-" & Val(AppStartup.VersionText) + 1
                Q1End = "31-MAR-" & Val(AppStartup.VersionText) + 1

            End If

            If AppStartup.DownloadUrl <> "Yes" Then
                ' DateDiff returns the days from Q1Start to the cell date, so a date one day
                ' before the start gives -1 and is flagged.
                If DateDiff("d", Q1Start, _cellText) < 0 Then
                    AppStartup.SummarySheet.Cells(r, c).FillColor = Color.Red
                    If AppStartup.DownloadUrl = "Yes" Then
                        AddErrorListItem("", r + 1, AppStartup.SummarySheet.Cells(r, c).DisplayText.ToString, "Q1date", AppStartup.SummarySheet.Cells(r, c).GetReferenceA1.ToString, "")
                    Else
                        AddErrorListItem("", r + 1, AppStartup.SummarySheet.Cells(r, c).DisplayText.ToString, "Q1date", AppStartup.SummarySheet.Cells(r, c).GetReferenceA1.ToString, "")
                    End If

                ElseIf DateDiff("d", Q1Start, _cellText) >= 0 And DateDiff("d", Q1End, _cellText) <= 0 Then

                Else
                    AppStartup.SummarySheet.Cells(r, c).FillColor = Color.Red
                    If AppStartup.DownloadUrl = "Yes" Then
                        AddErrorListItem("", r + 1, AppStartup.SummarySheet.Cells(r, c).DisplayText.ToString, "Q1date", AppStartup.SummarySheet.Cells(r, c).GetReferenceA1.ToString, "")
                    Else
                        AddErrorListItem("", r + 1, AppStartup.SummarySheet.Cells(r, c).DisplayText.ToString, "Q1date", AppStartup.SummarySheet.Cells(r, c).GetReferenceA1.ToString, "")
                    End If

                End If
            ElseIf AppStartup.DownloadUrl = "TO NON POOL" Then
                If DateDiff("d", Q1Start, _cellText) >= 0 And DateDiff("d", Q1End, _cellText) <= 0 Then

                Else
                    AppStartup.SummarySheet.Cells(r, c).FillColor = Color.Red
                    If AppStartup.DownloadUrl = "Yes" Then
                        AddErrorListItem("", r + 1, AppStartup.SummarySheet.Cells(r, c).DisplayText.ToString, "Q1date", AppStartup.SummarySheet.Cells(r, c).GetReferenceA1.ToString, "")
                    Else
                        AddErrorListItem("", r + 1, AppStartup.SummarySheet.Cells(r, c).DisplayText.ToString, "Q1date", AppStartup.SummarySheet.Cells(r, c).GetReferenceA1.ToString, "")
                    End If
                End If
            End If

        End If

    End Sub

    Sub CheckPanRef(r As Double, c As Double)
        Dim spn, pref As String
        ' The PAN text comes from column c and the deciding code from column 2 of the same row.
        spn = UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(r, c).DisplayText))
        pref = UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(r, 2).DisplayText))
        Try

            If pref = "P2AA" Or pref = "P2AD" Or pref = "P2AE" Then
                ' Select Case True runs only the first matching case, so an empty value produces a
                ' single error entry.
                Select Case True
                    Case spn = ""

                        AppStartup.SummarySheet.Cells(r, c).FillColor = Color.Red
                        AddErrorListItem("", r + 1, AppStartup.SummarySheet.Cells(r, c).Value.ToString, "PansExists", AppStartup.SummarySheet.Cells(r, c).GetReferenceA1.ToString, "")

                    ' The length test trims the text first, so surrounding spaces do not count
                    ' towards the ten-character limit.
                    Case Len(UCase(Trim(spn))) > 10
                        AppStartup.SummarySheet.Cells(r, c).FillColor = Color.Red
                        AddErrorListItem("", r + 1, AppStartup.SummarySheet.Cells(r, c).Value.ToString, "PansExists", AppStartup.SummarySheet.Cells(r, c).GetReferenceA1.ToString, "")

                End Select


            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Same rule as CheckPanRef, but the code is read from column 3.
    ''' </summary>
    Sub CheckPanRefSalary(r As Double, c As Double)
        Dim spn, pref As String
        spn = UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(r, c).DisplayText))
        pref = UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(r, 3).DisplayText))
        Try

            If pref = "P2AA" Or pref = "P2AD" Or pref = "P2AE" Then
                Select Case True
                    Case spn = ""


                        AppStartup.SummarySheet.Cells(r, c).FillColor = Color.Red
                        AddErrorListItem("", r + 1, AppStartup.SummarySheet.Cells(r, c).Value.ToString, "PansExists", AppStartup.SummarySheet.Cells(r, c).GetReferenceA1.ToString, "")

                End Select
                ' This runs after the Select. Because an empty value cannot exceed ten characters,
                ' a cell gets at most one entry. Unlike CheckPanRef, the text is not trimmed here.
                If Len(spn) > 10 Then

                    AppStartup.SummarySheet.Cells(r, c).FillColor = Color.Red
                    AddErrorListItem("", r + 1, AppStartup.SummarySheet.Cells(r, c).Value.ToString, "PansExists", AppStartup.SummarySheet.Cells(r, c).GetReferenceA1.ToString, "")

                End If

            Else
                ' For rows with any other code, a filled PAN cell is emptied instead of being
                ' flagged.
                If spn <> "" Then
                    AppStartup.SummarySheet.Cells(r, c).Value = ""
                End If

            End If
        Catch ex As Exception

        End Try

    End Sub


End Class
