' Runs a text search over the deductee data by turning on spreadsheet autofilters.
' SearchDeducteebyFilter first clears old filters and shows a wait message. It then picks a sheet
' layout by comparing AppStartup.DownloadUrl with decoded strings, and within that layout picks
' the column from Columnvalue. Each case applies an autofilter to a range, puts a custom filter on
' one column and records a cell address in selectedrang. At the end the active worksheet selects
' and scrolls to that address, and the wait message is closed on both success and failure.
Imports DevExpress.Office.Services
Imports DevExpress.Services
Imports DevExpress.Spreadsheet


Imports MySql.Data.MySqlClient
Imports DevExpress.XtraSpreadsheet.Menu
Imports DevExpress.XtraSpreadsheet.Commands
Imports System.Xml.XPath
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraEditors

Imports BrasatiaDownload
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' searchvalue is the text to look for and is passed ByVal, so adding wildcards to it below
    ''' leaves the caller's string unchanged. Columnvalue is matched against "PAN", "Deducteename",
    ''' "PANStatus", "Form Name" and "Form No", and the last two are handled only in the first
    ''' layout branch.
    ''' </summary>
    Public Sub SearchDeducteebyFilter(ByVal searchvalue As String, ByVal Columnvalue As String)
        Dim filterRange As Range
        ' Holds the address of the cell to select once filtering is done; each matched case
        ' overwrites it with a decoded address.
        Dim selectedrang As String = ""
        Try

            ' Clearing the summary sheet's filter first means each search starts from all rows
            ' instead of narrowing the previous result.
            AppStartup.SummarySheet.AutoFilter.Disable()
            ' The wait message opened here is closed on both exit paths, after the selection and
            ' in the Catch block.
            AppStartup.ShowWaitMessage(StringDecoder.ReadString(35809))
            ' The layout is chosen by comparing DownloadUrl with decoded strings, and only this
            ' first branch also handles the form columns on the archive sheet.
            If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then

                ' Only this branch filters ArchiveSheet, so this is the only place its old filter
                ' is also cleared.
                AppStartup.ArchiveSheet.AutoFilter.Disable()

                Dim workbook As IWorkbook = SpreadsheetControl1.Document
                workbook.Worksheets.ActiveWorksheet = workbook.Worksheets("Deductee Information")

                If Columnvalue = "PAN" Then
                    ' Every case in this branch filters over the same decoded range, and the index
                    ' given to AutoFilter.Columns counts from the first column of that range, so
                    ' the same field can have different indexes in different branches.
                    filterRange = AppStartup.SummarySheet.Range(StringDecoder.ReadString(51244))


                    AppStartup.SummarySheet.AutoFilter.Apply(filterRange)
                    selectedrang = StringDecoder.ReadString(51255)

                    With AppStartup.SummarySheet.AutoFilter.Columns(4)
                        ' Wrapping the text in asterisks turns the Equal comparison into a
                        ' contains match: a search for ABC becomes *ABC*, which keeps any cell
                        ' that has ABC anywhere in it.
                        searchvalue = "*" + searchvalue + "*"
                        ' With the last argument False, the two criteria are joined by OR, so rows
                        ' whose cell in this column is blank also stay visible next to the
                        ' matches.
                        .ApplyCustomFilter(searchvalue, FilterComparisonOperator.Equal, FilterValue.FilterByBlank, FilterComparisonOperator.Equal, False)
                    End With


                ElseIf Columnvalue = "Deducteename" Then
                    filterRange = AppStartup.SummarySheet.Range(StringDecoder.ReadString(51244))

                    AppStartup.SummarySheet.AutoFilter.Apply(filterRange)
                    selectedrang = StringDecoder.ReadString(51255)


                    ' Here the name is searched in column 3 of the range, while the later layout
                    ' branches use column 2 for the same search.
                    With AppStartup.SummarySheet.AutoFilter.Columns(3)
                        searchvalue = "*" + searchvalue + "*"
                        .ApplyCustomFilter(searchvalue, FilterComparisonOperator.Equal, FilterValue.FilterByBlank, FilterComparisonOperator.Equal, False)
                    End With


                ElseIf Columnvalue = "PANStatus" Then
                    filterRange = AppStartup.SummarySheet.Range(StringDecoder.ReadString(51244))

                    AppStartup.SummarySheet.AutoFilter.Apply(filterRange)
                    selectedrang = StringDecoder.ReadString(51260)

                    ' In this branch PANStatus also gets the wildcard wrapping, so it is a
                    ' contains match; the later branches pass the status through unchanged.
                    With AppStartup.SummarySheet.AutoFilter.Columns(11)
                        searchvalue = "*" + searchvalue + "*"
                        .ApplyCustomFilter(searchvalue, FilterComparisonOperator.Equal, FilterValue.FilterByBlank, FilterComparisonOperator.Equal, False)
                    End With


                ElseIf Columnvalue = "Form Name" Then

                    ' The first four characters of the year cell are compared as a number. For
                    ' example, "2019-20" gives 2019, which chooses "Annexure A". Empty or
                    ' non-numeric text gives Val 0, which chooses "Annexure".
                    If Val(Strings.Left(AppStartup.DataSheet.Cells.Item(30, 1).DisplayText, 4)) >= 2018 Then

                        ' Form searches filter the archive sheet and switch the active worksheet
                        ' to the annexure that fits the year, so the selection at the end lands on
                        ' that sheet.
                        filterRange = AppStartup.ArchiveSheet.Range(StringDecoder.ReadString(51244))
                        selectedrang = StringDecoder.ReadString(51255)
                        workbook.Worksheets.ActiveWorksheet = workbook.Worksheets("Annexure A")
                        AppStartup.ArchiveSheet.AutoFilter.Apply(filterRange)

                        With AppStartup.ArchiveSheet.AutoFilter.Columns(3)
                            searchvalue = "*" + searchvalue + "*"
                            .ApplyCustomFilter(searchvalue, FilterComparisonOperator.Equal, FilterValue.FilterByBlank, FilterComparisonOperator.Equal, False)
                        End With


                    ElseIf Val(Strings.Left(AppStartup.DataSheet.Cells.Item(30, 1).DisplayText, 4)) < 2018 Then

                        filterRange = AppStartup.ArchiveSheet.Range(StringDecoder.ReadString(51244))
                        selectedrang = StringDecoder.ReadString(51265)
                        workbook.Worksheets.ActiveWorksheet = workbook.Worksheets("Annexure")
                        AppStartup.ArchiveSheet.AutoFilter.Apply(filterRange)

                        With AppStartup.ArchiveSheet.AutoFilter.Columns(2)
                            searchvalue = "*" + searchvalue + "*"
                            .ApplyCustomFilter(searchvalue, FilterComparisonOperator.Equal, FilterValue.FilterByBlank, FilterComparisonOperator.Equal, False)
                        End With
                    End If

                ElseIf Columnvalue = "Form No" Then

                    If Val(Strings.Left(AppStartup.DataSheet.Cells.Item(30, 1).DisplayText, 4)) >= 2018 Then

                        filterRange = AppStartup.ArchiveSheet.Range(StringDecoder.ReadString(51244))
                        selectedrang = StringDecoder.ReadString(51270)
                        workbook.Worksheets.ActiveWorksheet = workbook.Worksheets("Annexure A")
                        AppStartup.ArchiveSheet.AutoFilter.Apply(filterRange)

                        ' Both year cases filter column 1 and select the same decoded cell, so
                        ' only the annexure sheet that is made active differs.
                        With AppStartup.ArchiveSheet.AutoFilter.Columns(1)


                            searchvalue = "*" + searchvalue + "*"
                            .ApplyCustomFilter(searchvalue, FilterComparisonOperator.Equal, FilterValue.FilterByBlank, FilterComparisonOperator.Equal, False)

                        End With

                    ElseIf Val(Strings.Left(AppStartup.DataSheet.Cells.Item(30, 1).DisplayText, 4)) < 2018 Then

                        filterRange = AppStartup.ArchiveSheet.Range(StringDecoder.ReadString(51244))
                        selectedrang = StringDecoder.ReadString(51270)
                        workbook.Worksheets.ActiveWorksheet = workbook.Worksheets("Annexure")
                        AppStartup.ArchiveSheet.AutoFilter.Apply(filterRange)

                        With AppStartup.ArchiveSheet.AutoFilter.Columns(1)
                            searchvalue = "*" + searchvalue + "*"
                            .ApplyCustomFilter(searchvalue, FilterComparisonOperator.Equal, FilterValue.FilterByBlank, FilterComparisonOperator.Equal, False)
                        End With
                    End If
                End If

            ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29164) Then


                ' This branch activates the sheet through AppStartup.SourceWorkbook instead of the
                ' control's document. It applies one autofilter over a decoded range before
                ' choosing the column, and all three cases share that range.
                AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet = AppStartup.SourceWorkbook.Worksheets("Deductee Information")
                filterRange = AppStartup.SummarySheet.Range(StringDecoder.ReadString(51275))


                AppStartup.SummarySheet.AutoFilter.Apply(filterRange)

                If Columnvalue = "PAN" Then


                    selectedrang = StringDecoder.ReadString(51286)
                    With AppStartup.SummarySheet.AutoFilter.Columns(4)
                        searchvalue = "*" + searchvalue + "*"
                        .ApplyCustomFilter(searchvalue, FilterComparisonOperator.Equal, FilterValue.FilterByBlank, FilterComparisonOperator.Equal, False)
                    End With

                ElseIf Columnvalue = "Deducteename" Then


                    selectedrang = StringDecoder.ReadString(51265)
                    With AppStartup.SummarySheet.AutoFilter.Columns(2)
                        searchvalue = "*" + searchvalue + "*"
                        .ApplyCustomFilter(searchvalue, FilterComparisonOperator.Equal, FilterValue.FilterByBlank, FilterComparisonOperator.Equal, False)
                    End With


                ElseIf Columnvalue = "PANStatus" Then

                    selectedrang = StringDecoder.ReadString(51291)

                    ' No wildcards are added here, so the status must equal the whole cell text to
                    ' match, while blank cells still pass through the OR with FilterByBlank.
                    AppStartup.SummarySheet.AutoFilter.Columns(18).ApplyCustomFilter(searchvalue, FilterComparisonOperator.Equal, FilterValue.FilterByBlank, FilterComparisonOperator.Equal, False)

                End If


            ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then

                ' Same steps as the branch above, but the sheet is switched on the control's own
                ' document.
                Dim workbook As IWorkbook = SpreadsheetControl1.Document
                workbook.Worksheets.ActiveWorksheet = workbook.Worksheets("Deductee Information")
                filterRange = AppStartup.SummarySheet.Range(StringDecoder.ReadString(51275))


                AppStartup.SummarySheet.AutoFilter.Apply(filterRange)
                If Columnvalue = "PAN" Then
                    selectedrang = StringDecoder.ReadString(51286)
                    With AppStartup.SummarySheet.AutoFilter.Columns(4)
                        searchvalue = "*" + searchvalue + "*"
                        .ApplyCustomFilter(searchvalue, FilterComparisonOperator.Equal, FilterValue.FilterByBlank, FilterComparisonOperator.Equal, False)
                    End With

                ElseIf Columnvalue = "Deducteename" Then

                    selectedrang = StringDecoder.ReadString(51265)
                    With AppStartup.SummarySheet.AutoFilter.Columns(2)
                        searchvalue = "*" + searchvalue + "*"
                        .ApplyCustomFilter(searchvalue, FilterComparisonOperator.Equal, FilterValue.FilterByBlank, FilterComparisonOperator.Equal, False)
                    End With


                ElseIf Columnvalue = "PANStatus" Then

                    selectedrang = StringDecoder.ReadString(51291)

                    AppStartup.SummarySheet.AutoFilter.Columns(18).ApplyCustomFilter(searchvalue, FilterComparisonOperator.Equal, FilterValue.FilterByBlank, FilterComparisonOperator.Equal, False)

                End If


            Else

                Dim workbook As IWorkbook = SpreadsheetControl1.Document
                workbook.Worksheets.ActiveWorksheet = workbook.Worksheets("Form16 (Annexure A & B)")
                ' Unlike the other branches, the range is a literal covering columns A to J and
                ' rows 1 to 100000, so rows below 100000 fall outside the filter.
                filterRange = AppStartup.SummarySheet.Range("A1:J100000")


                AppStartup.SummarySheet.AutoFilter.Apply(filterRange)

                If Columnvalue = "PAN" Then


                    selectedrang = StringDecoder.ReadString(51286)
                    With AppStartup.SummarySheet.AutoFilter.Columns(4)
                        searchvalue = "*" + searchvalue + "*"
                        .ApplyCustomFilter(searchvalue, FilterComparisonOperator.Equal, FilterValue.FilterByBlank, FilterComparisonOperator.Equal, False)
                    End With

                ElseIf Columnvalue = "Deducteename" Then

                    selectedrang = StringDecoder.ReadString(51265)
                    With AppStartup.SummarySheet.AutoFilter.Columns(2)
                        searchvalue = "*" + searchvalue + "*"
                        .ApplyCustomFilter(searchvalue, FilterComparisonOperator.Equal, FilterValue.FilterByBlank, FilterComparisonOperator.Equal, False)
                    End With


                ElseIf Columnvalue = "PANStatus" Then

                    selectedrang = StringDecoder.ReadString(51307)

                    AppStartup.SummarySheet.AutoFilter.Columns(19).ApplyCustomFilter(searchvalue, FilterComparisonOperator.Equal, FilterValue.FilterByBlank, FilterComparisonOperator.Equal, False)
                End If
            End If

            ' FreezeRows(0) keeps the top row of whichever sheet is now active fixed while the
            ' filtered rows scroll.
            SpreadsheetControl1.ActiveWorksheet.FreezeRows(0)
            ' selectedrang is read as an address on the active worksheet, so the address set by
            ' the branch belongs to the sheet that branch activated.
            SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells(selectedrang)
            SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)

            AppStartup.CloseWaitMessage()
        Catch ex As Exception
            ' Any exception from the steps above lands here, and the method returns with whatever
            ' filters were already applied. The wait message is closed before the message box so
            ' it does not stay open over the error.
            AppStartup.CloseWaitMessage()
            Dim lngmessage As MsgBoxResult
            lngmessage = MsgBox(ex.Message.ToString)
        End Try


    End Sub

End Class
