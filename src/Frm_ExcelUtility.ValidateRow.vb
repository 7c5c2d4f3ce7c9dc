' Checks one row of the shared report sheet against rules picked by the current form code. When a
' rule is broken, it fills the offending cell red and records the problem through
' AddErrorListItem. ValidateRow first chooses a column layout from AppStartup.DownloadUrl and
' reads five trimmed cell texts. It then applies one of two rule sets, depending on which group
' RowCounter.FormCode falls into. Every report is followed by the end of the method, so one call
' adds at most one error entry for the row.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports DevExpress.XtraEditors
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.Model
Imports DevExpress.Spreadsheet
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports Activation
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' NEWRROW selects the row in every Cells lookup and is also passed on as the row of each error
    ''' entry. Apart from the white fill in the ReadString(958) branches, this method never clears a
    ''' fill, so a red cell from an earlier call stays red here even when the row now passes.
    ''' </summary>
    Private Sub ValidateRow(NEWRROW As Double, rowitem As Double)
        Dim PanNO As String
        Dim AOPPerson As String
        Dim AOPCode As String
        Dim ChartType As String
        Dim ChartTypeNEW As String
        ' When DownloadUrl equals ReadString(18055), the fields sit one column to the left of the
        ' other layout: 12, 9, 8, 13, 11 here versus 13, 10, 9, 14, 12 in the Else branch. The
        ' rule logic in both branches is otherwise the same, so any rule change must be made in
        ' both.
        If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
            ' DisplayText is the text the cell shows, and Trim strips surrounding blanks. A cell
            ' holding only spaces therefore counts as empty in the checks below; for example, "
            ' AB1 " becomes "AB1".
            PanNO = Trim(AppStartup.ReportSheet.Cells(NEWRROW, 12).DisplayText.ToString())
            AOPPerson = Trim(AppStartup.ReportSheet.Cells(NEWRROW, 9).DisplayText.ToString())
            AOPCode = Trim(AppStartup.ReportSheet.Cells(NEWRROW, 8).DisplayText.ToString())
            ChartType = Trim(AppStartup.ReportSheet.Cells(NEWRROW, 13).DisplayText.ToString())
            ChartTypeNEW = Trim(AppStartup.ReportSheet.Cells(NEWRROW, 11).DisplayText.ToString())
            ' This is the first group of eight form codes. VB's Or evaluates every operand, so all
            ' ReadString calls run even when the first one matches. If FormCode is in neither
            ' group, the row passes with no check at all.
            If RowCounter.FormCode = StringDecoder.ReadString(49354) Or RowCounter.FormCode = StringDecoder.ReadString(29797) Or
               RowCounter.FormCode = StringDecoder.ReadString(29837) Or RowCounter.FormCode = StringDecoder.ReadString(34674) Or
               RowCounter.FormCode = StringDecoder.ReadString(49374) Or RowCounter.FormCode = StringDecoder.ReadString(34641) Or
               RowCounter.FormCode = StringDecoder.ReadString(35637) Or RowCounter.FormCode = StringDecoder.ReadString(35727) Then
                ' This ElseIf chain stops at the first failure, tested in this order: column 11
                ' empty or equal to ReadString(958), then the column 12 length, then column 9
                ' empty, then the column 13 conflict. A row breaking several rules reports only
                ' the earliest one per call.
                If ChartTypeNEW = "" Or ChartTypeNEW = StringDecoder.ReadString(958) Then
                    AppStartup.ReportSheet.Cells(NEWRROW, 11).FillColor = Color.Red
                    ' Each error entry has the same shape. The ReadString(29510) and
                    ' ReadString(21330) arguments never change. The row, the cell's current
                    ' display text, a rule-specific message and the cell's A1-style reference
                    ' vary. The message index marks the rule: 64955 for this column, 64998 for the
                    ' column 12 checks, 65051 for the empty column 9, and 65086 for the column 13
                    ' conflict.
                    AddErrorListItem(StringDecoder.ReadString(29510), NEWRROW, AppStartup.ReportSheet.Cells(NEWRROW, 11).DisplayText.ToString, StringDecoder.ReadString(64955), _
                                 AppStartup.ReportSheet.Cells(NEWRROW, 11).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                    Exit Sub

                ElseIf Len(PanNO) <= 0 Then
                    AppStartup.ReportSheet.Cells(NEWRROW, 12).FillColor = Color.Red
                    AddErrorListItem(StringDecoder.ReadString(29510), NEWRROW, AppStartup.ReportSheet.Cells(NEWRROW, 12).DisplayText.ToString, StringDecoder.ReadString(64998), _
                                         AppStartup.ReportSheet.Cells(NEWRROW, 12).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                    Exit Sub
                ElseIf Len(PanNO) > 5 Then
                    AppStartup.ReportSheet.Cells(NEWRROW, 12).FillColor = Color.Red
                    AddErrorListItem(StringDecoder.ReadString(29510), NEWRROW, AppStartup.ReportSheet.Cells(NEWRROW, 12).DisplayText.ToString, StringDecoder.ReadString(64998), _
                                         AppStartup.ReportSheet.Cells(NEWRROW, 12).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                    Exit Sub
                ElseIf AOPPerson = "" Then
                    AppStartup.ReportSheet.Cells(NEWRROW, 9).FillColor = Color.Red
                    AddErrorListItem(StringDecoder.ReadString(29510), NEWRROW, AppStartup.ReportSheet.Cells(NEWRROW, 9).DisplayText.ToString, StringDecoder.ReadString(65051), _
                                        AppStartup.ReportSheet.Cells(NEWRROW, 9).GetReferenceA1.ToString, StringDecoder.ReadString(21330))

                    Exit Sub
                ElseIf AOPCode <> "" Then

                    If ChartType <> "" Then

                        AppStartup.ReportSheet.Cells(NEWRROW, 13).FillColor = Color.Red
                        AddErrorListItem(StringDecoder.ReadString(29510), NEWRROW, AppStartup.ReportSheet.Cells(NEWRROW, 13).DisplayText.ToString, StringDecoder.ReadString(65086), _
                                                         AppStartup.ReportSheet.Cells(NEWRROW, 13).GetReferenceA1.ToString, StringDecoder.ReadString(21330))

                        Exit Sub
                    End If


                End If
            ElseIf RowCounter.FormCode = StringDecoder.ReadString(34644) Or RowCounter.FormCode = StringDecoder.ReadString(34677) Or
                  RowCounter.FormCode = StringDecoder.ReadString(34671) Or RowCounter.FormCode = StringDecoder.ReadString(34686) Or
                  RowCounter.FormCode = StringDecoder.ReadString(34823) Or RowCounter.FormCode = StringDecoder.ReadString(34826) Or
                  RowCounter.FormCode = StringDecoder.ReadString(59294) Or RowCounter.FormCode = StringDecoder.ReadString(955) Then
                ' In the second group, an empty column 11 is rejected at once. A column 11 value
                ' matching neither ReadString(955) nor ReadString(958) passes with no further
                ' check.
                If ChartTypeNEW = "" Then
                    AppStartup.ReportSheet.Cells(NEWRROW, 11).FillColor = Color.Red
                    AddErrorListItem(StringDecoder.ReadString(29510), NEWRROW, AppStartup.ReportSheet.Cells(NEWRROW, 11).DisplayText.ToString, StringDecoder.ReadString(64955), _
                                 AppStartup.ReportSheet.Cells(NEWRROW, 11).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                    Exit Sub
                End If
                ' For ReadString(955) the checks are presence only. Column 12 must be non-empty,
                ' with no five-character limit unlike the first group, and then column 9 must be
                ' non-empty.
                If ChartTypeNEW = StringDecoder.ReadString(955) Then
                    If PanNO = "" Then
                        AppStartup.ReportSheet.Cells(NEWRROW, 12).FillColor = Color.Red
                        AddErrorListItem(StringDecoder.ReadString(29510), NEWRROW, AppStartup.ReportSheet.Cells(NEWRROW, 12).DisplayText.ToString, StringDecoder.ReadString(64998), _
                                             AppStartup.ReportSheet.Cells(NEWRROW, 12).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                        Exit Sub
                    ElseIf AOPPerson = "" Then
                        AppStartup.ReportSheet.Cells(NEWRROW, 9).FillColor = Color.Red
                        AddErrorListItem(StringDecoder.ReadString(29510), NEWRROW, AppStartup.ReportSheet.Cells(NEWRROW, 9).DisplayText.ToString, StringDecoder.ReadString(65051), _
                                             AppStartup.ReportSheet.Cells(NEWRROW, 9).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                        Exit Sub
                    ElseIf AOPCode <> "" Then
                        ' A filled column 8 ends the checks with the row accepted; unlike the
                        ' first group, column 13 is never tested here.
                        Exit Sub
                    End If
                ElseIf ChartTypeNEW = StringDecoder.ReadString(958) Then
                    ' For ReadString(958), a filled column 9 is accepted and its fill reset to
                    ' white, which removes any red left on that cell. Only when column 9 is empty
                    ' is a filled column 12 flagged, so a row with both empty passes.
                    If AOPPerson <> "" Then
                        AppStartup.ReportSheet.Cells(NEWRROW, 9).FillColor = Color.White
                        Exit Sub
                    ElseIf PanNO <> "" Then
                        AppStartup.ReportSheet.Cells(NEWRROW, 12).FillColor = Color.Red
                        AddErrorListItem(StringDecoder.ReadString(29510), NEWRROW, AppStartup.ReportSheet.Cells(NEWRROW, 12).DisplayText.ToString, StringDecoder.ReadString(64998), _
                                         AppStartup.ReportSheet.Cells(NEWRROW, 12).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                        Exit Sub
                    End If
                End If

            End If
        Else
            ' These are the same five fields as in the first layout, read one column further
            ' right; every check below reports against these column numbers.
            PanNO = Trim(AppStartup.ReportSheet.Cells(NEWRROW, 13).DisplayText.ToString())
            AOPPerson = Trim(AppStartup.ReportSheet.Cells(NEWRROW, 10).DisplayText.ToString())
            AOPCode = Trim(AppStartup.ReportSheet.Cells(NEWRROW, 9).DisplayText.ToString())
            ChartType = Trim(AppStartup.ReportSheet.Cells(NEWRROW, 14).DisplayText.ToString())
            ChartTypeNEW = Trim(AppStartup.ReportSheet.Cells(NEWRROW, 12).DisplayText.ToString())
            ' This is the same first group of form codes as above. The checks mirror the first
            ' layout with all columns shifted by one.
            If RowCounter.FormCode = StringDecoder.ReadString(49354) Or RowCounter.FormCode = StringDecoder.ReadString(29797) Or
               RowCounter.FormCode = StringDecoder.ReadString(29837) Or RowCounter.FormCode = StringDecoder.ReadString(34674) Or
               RowCounter.FormCode = StringDecoder.ReadString(49374) Or RowCounter.FormCode = StringDecoder.ReadString(34641) Or
               RowCounter.FormCode = StringDecoder.ReadString(35637) Or RowCounter.FormCode = StringDecoder.ReadString(35727) Then
                ' Column 12 empty or equal to ReadString(958) is flagged with message 64955, as
                ' column 11 is in the other layout.
                If ChartTypeNEW = "" Or ChartTypeNEW = StringDecoder.ReadString(958) Then
                    AppStartup.ReportSheet.Cells(NEWRROW, 12).FillColor = Color.Red
                    AddErrorListItem(StringDecoder.ReadString(29510), NEWRROW, AppStartup.ReportSheet.Cells(NEWRROW, 12).DisplayText.ToString, StringDecoder.ReadString(64955), _
                                 AppStartup.ReportSheet.Cells(NEWRROW, 12).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                    Exit Sub

                ElseIf Len(PanNO) <= 0 Then
                    AppStartup.ReportSheet.Cells(NEWRROW, 13).FillColor = Color.Red
                    AddErrorListItem(StringDecoder.ReadString(29510), NEWRROW, AppStartup.ReportSheet.Cells(NEWRROW, 13).DisplayText.ToString, StringDecoder.ReadString(64998), _
                                         AppStartup.ReportSheet.Cells(NEWRROW, 13).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                    Exit Sub
                ElseIf Len(PanNO) > 5 Then
                    ' The same five-character limit applies here to column 13: "ABCDEF" fails and
                    ' "ABC" passes.
                    AppStartup.ReportSheet.Cells(NEWRROW, 13).FillColor = Color.Red
                    AddErrorListItem(StringDecoder.ReadString(29510), NEWRROW, AppStartup.ReportSheet.Cells(NEWRROW, 13).DisplayText.ToString, StringDecoder.ReadString(64998), _
                                         AppStartup.ReportSheet.Cells(NEWRROW, 13).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                    Exit Sub
                ElseIf AOPPerson = "" Then
                    AppStartup.ReportSheet.Cells(NEWRROW, 10).FillColor = Color.Red
                    AddErrorListItem(StringDecoder.ReadString(29510), NEWRROW, AppStartup.ReportSheet.Cells(NEWRROW, 10).DisplayText.ToString, StringDecoder.ReadString(65051), _
                                        AppStartup.ReportSheet.Cells(NEWRROW, 10).GetReferenceA1.ToString, StringDecoder.ReadString(21330))

                    Exit Sub
                ElseIf AOPCode <> "" Then

                    ' Column 14 is flagged only when column 9 is also filled; with column 9 empty
                    ' the row passes.
                    If ChartType <> "" Then
                        AppStartup.ReportSheet.Cells(NEWRROW, 14).FillColor = Color.Red
                        AddErrorListItem(StringDecoder.ReadString(29510), NEWRROW, AppStartup.ReportSheet.Cells(NEWRROW, 14).DisplayText.ToString, StringDecoder.ReadString(65086), _
                                                         AppStartup.ReportSheet.Cells(NEWRROW, 14).GetReferenceA1.ToString, StringDecoder.ReadString(21330))

                        Exit Sub
                    End If


                End If
            ElseIf RowCounter.FormCode = StringDecoder.ReadString(34644) Or RowCounter.FormCode = StringDecoder.ReadString(34677) Or
                    RowCounter.FormCode = StringDecoder.ReadString(34671) Or RowCounter.FormCode = StringDecoder.ReadString(34686) Or
                    RowCounter.FormCode = StringDecoder.ReadString(34823) Or RowCounter.FormCode = StringDecoder.ReadString(34826) Or
                    RowCounter.FormCode = StringDecoder.ReadString(59294) Or RowCounter.FormCode = StringDecoder.ReadString(955) Then
                ' In the second group for this layout, only an empty column 12 is rejected
                ' immediately.
                If ChartTypeNEW = "" Then
                    AppStartup.ReportSheet.Cells(NEWRROW, 12).FillColor = Color.Red
                    AddErrorListItem(StringDecoder.ReadString(29510), NEWRROW, AppStartup.ReportSheet.Cells(NEWRROW, 12).DisplayText.ToString, StringDecoder.ReadString(64955), _
                                 AppStartup.ReportSheet.Cells(NEWRROW, 12).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                    Exit Sub
                End If
                ' For ReadString(955), column 13 and then column 10 must be non-empty. A filled
                ' column 9 afterwards just ends the checks.
                If ChartTypeNEW = StringDecoder.ReadString(955) Then
                    If PanNO = "" Then
                        AppStartup.ReportSheet.Cells(NEWRROW, 13).FillColor = Color.Red
                        AddErrorListItem(StringDecoder.ReadString(29510), NEWRROW, AppStartup.ReportSheet.Cells(NEWRROW, 13).DisplayText.ToString, StringDecoder.ReadString(64998), _
                                             AppStartup.ReportSheet.Cells(NEWRROW, 13).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                        Exit Sub
                    ElseIf AOPPerson = "" Then
                        AppStartup.ReportSheet.Cells(NEWRROW, 10).FillColor = Color.Red
                        AddErrorListItem(StringDecoder.ReadString(29510), NEWRROW, AppStartup.ReportSheet.Cells(NEWRROW, 10).DisplayText.ToString, StringDecoder.ReadString(65051), _
                                             AppStartup.ReportSheet.Cells(NEWRROW, 10).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                        Exit Sub
                    ElseIf AOPCode <> "" Then
                        Exit Sub
                    End If
                ElseIf ChartTypeNEW = StringDecoder.ReadString(958) Then
                    ' A filled column 10 is accepted and its fill set to white, clearing any
                    ' earlier red on that cell.
                    If AOPPerson <> "" Then
                        AppStartup.ReportSheet.Cells(NEWRROW, 10).FillColor = Color.White
                        Exit Sub
                    ElseIf PanNO <> "" Then
                        ' A filled column 13 is flagged only when column 10 is empty. This is the
                        ' last possible report, so the method ends right after it without an
                        ' explicit exit.
                        AppStartup.ReportSheet.Cells(NEWRROW, 13).FillColor = Color.Red
                        AddErrorListItem(StringDecoder.ReadString(29510), NEWRROW, AppStartup.ReportSheet.Cells(NEWRROW, 13).DisplayText.ToString, StringDecoder.ReadString(64998), _
                                        AppStartup.ReportSheet.Cells(NEWRROW, 13).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                    End If

                End If

            End If
        End If
    End Sub

End Class
