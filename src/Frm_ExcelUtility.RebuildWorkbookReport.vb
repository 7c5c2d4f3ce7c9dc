' Fills a fixed-layout report sheet in the workbook at Activation.AppStartup.ActiveFilePath from
' the form's report settings and validation result, then pastes two copies of the first sheet of a
' template workbook into a second sheet of that same workbook. Each sheet is unprotected before it
' is written and its sheet protection is set again afterwards. The steps run in order: report
' cells first, then the first pasted block, then the second block placed below it, and finally the
' template is closed and the workbook is saved and closed. Success returns True, and any exception
' shows its message and returns False.
Imports Excel = Microsoft.Office.Interop.Excel

Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Returns True only when every step up to the final close succeeds. If an exception is raised
    ''' before the Save call, this method does not save the workbook, so earlier cell writes stay
    ''' unsaved in Excel.
    ''' </summary>
    Private Function RebuildWorkbookReport() As Boolean
        Try
            Dim excelFILE As String
            Dim excelSheet As String
            Dim excelWB As Excel.Workbook
            Dim excelWS As Excel.Worksheet
            Dim LastIndx As Double

            excelFILE = Activation.AppStartup.ActiveFilePath
            excelSheet = "Form16"
            ' GetObject with a file path gives back the Excel object for that file. The cast
            ' throws if it is not a workbook, and the Catch block then handles that failure.
            excelWB = DirectCast(GetObject(excelFILE), Excel.Workbook)
            excelWS = DirectCast(excelWB.Sheets(excelSheet), Excel.Worksheet)
            ' Workbook and sheet protection are both lifted before any cell is written, because
            ' writing to a locked cell on a protected sheet raises an error.
            excelWB.Unprotect("WORKBOOK_PASSWORD")
            excelWS.Unprotect("WORKBOOK_PASSWORD")
            excelWS.Activate()
            excelWS.Visible = Excel.XlSheetVisibility.xlSheetVisible

            ' Column 2 (B) holds the value for each row. Rows 1 to 32 each get one setting, and
            ' row 18 also gets a note in column C.
            Dim intR As Integer = 2

            With excelWS
                .Cells(1, intR).Value = _reportSettings.AccountCode
                .Cells(2, intR).Value = _reportSettings.AccountName
                .Cells(3, intR).Value = _reportSettings.EMPLOYERREFNO
                .Cells(4, intR).Value = _reportSettings.EMPLOYEENAME
                .Cells(5, intR).Value = _reportSettings.PANCARDNO
                .Cells(6, intR).Value = _reportSettings.FATHERNAME
                .Cells(7, intR).Value = _reportSettings.ADDRESS
                .Cells(8, intR).Value = _reportSettings.DESIGNATION
                .Cells(9, intR).Value = _reportSettings.UNDERASSESMENT
                .Cells(10, intR).Value = _reportSettings.DetailStateName
                .Cells(11, intR).Value = _reportSettings.FORMNO
                .Cells(12, intR).Value = _reportSettings.ASSESMENTYEAR
                .Cells(13, intR).Value = _reportSettings.PERIOD
                .Cells(14, intR).Value = _reportSettings.FINANCIALYEARTEXT
                .Cells(15, intR).Value = _reportSettings.DATEJOIN
                .Cells(16, intR).Value = _reportSettings.DetailCategory
                .Cells(17, intR).Value = _reportSettings.ASSISTANTNAME
                .Cells(18, intR).Value = _reportSettings.ACKNO
                .Cells(18, 3).Value = _reportSettings.Note5
                .Cells(19, intR).Value = _reportSettings.EMPPANNO
                .Cells(20, intR).Value = _reportSettings.BANKNAME
                .Cells(21, intR).Value = _reportSettings.BANKADD
                .Cells(22, intR).Value = _reportSettings.CHNO
                .Cells(23, intR).Value = _reportSettings.AMOUNT
                .Cells(24, intR).Value = _reportSettings.DetailStateNameAlt
                .Cells(25, intR).Value = _reportSettings.DATEDEPOSIT
                .Cells(26, intR).Value = _reportSettings.TRANSFEROTHERPF
                .Cells(27, intR).Value = _reportSettings.DetailReference
                .Cells(28, intR).Value = _reportSettings.TOTALCONTR
                .Cells(32, intR).Value = _reportSettings.FINANCIALYEAR
                ' Mid joins the first four characters to characters 5 to 10 with a hyphen. For
                ' example, "20232024" becomes "2023-2024". A shorter string just gives shorter
                ' parts.
                .Cells(29, intR).Value = Mid(_reportSettings.Department, 1, 4) & "-" & Mid(_reportSettings.Department, 5, 6)
                .Cells(30, intR).Value = Mid(_reportSettings.DetailFullPeriod, 1, 4) & "-" & Mid(_reportSettings.DetailFullPeriod, 5, 6)

                ' The first four characters of DetailFullPeriod serve as the start year for all
                ' the date texts below.
                Dim yrst As String = Mid(_reportSettings.DetailFullPeriod, 1, 4)
                ' Each branch writes a start date to B31 and F5, and a period to E5 that ends on
                ' 31/03 of the next year. In VB, + binds tighter than &, so the year is added
                ' before it is joined. For example, "2023" with "2-STJULY" gives "01/07/2023" and
                ' "01/07/2023-31/03/2024". If no code matches, B31, E5 and F5 are left as they
                ' were.
                If _reportSettings.FINANCIALYEAR = "1-STAPRIL" Then
                    .Cells(31, intR).Value = "01/04/" & yrst
                    .Cells(5, 5).Value = "01/04/" & yrst & "-31/03/" & Val(yrst) + 1
                    .Cells(5, 6).Value = "01/04/" & yrst
                ElseIf _reportSettings.FINANCIALYEAR = "2-STJULY" Then
                    .Cells(31, intR).Value = "01/07/" & yrst
                    .Cells(5, 5).Value = "01/07/" & yrst & "-31/03/" & Val(yrst) + 1
                    .Cells(5, 6).Value = "01/07/" & yrst
                ElseIf _reportSettings.FINANCIALYEAR = "3-STOCT" Then
                    .Cells(31, intR).Value = "01/10/" & yrst
                    .Cells(5, 5).Value = "01/10/" & yrst & "-31/03/" & Val(yrst) + 1
                    .Cells(5, 6).Value = "01/10/" & yrst
                ElseIf _reportSettings.FINANCIALYEAR = "4-STJAN" Then
                    ' For January the start falls in the following year, so "2023" gives
                    ' "01/01/2024" and E5 becomes "01/01/2024-31/03/2024". Here yrst + 1 converts
                    ' the string to a number before the concatenation.
                    .Cells(31, intR).Value = "01/01/" & yrst + 1
                    .Cells(5, 5).Value = "01/01/" & Val(yrst) + 1 & "-31/03/" & Val(yrst) + 1
                    .Cells(5, 6).Value = "01/01/" & Val(yrst) + 1
                End If

                .Cells(39, intR).Value = _reportSettings.DetailStartText
                .Cells(45, intR).Value = _reportSettings.DetailEndText

                .Cells(9, 5).Value = "Mrs. Kavita Rao"
                .Cells(9, 6).Value = _reportSettings.AmountValue
                .Cells(15, 3).Value = _reportSettings.DetailNote
                ' Column E gets fixed labels and column F gets the values beside them.
                ' HeaderStatus and HeaderNote are converted with ToString, so a Nothing value
                ' throws and sends control to the Catch block.
                .Cells(11, 5).Value = "Compensation on termination of service/employment"
                .Cells(11, 6).Value = _validationResult.CompanyCode
                .Cells(12, 5).Value = "Veluntary Retirement"
                .Cells(12, 6).Value = _validationResult.BatchNumber
                .Cells(13, 5).Value = "Death-Cum-Retirement gratuity"
                .Cells(13, 6).Value = _validationResult.Currency
                .Cells(14, 5).Value = "Death of the employee"
                .Cells(14, 6).Value = _validationResult.HeaderStatus.ToString
                .Cells(15, 5).Value = "Superannuation"
                .Cells(15, 6).Value = _validationResult.HeaderNote.ToString
                .Cells(16, 5).Value = "Medical treatments"
                .Cells(16, 6).Value = Activation.AppStartup.ErrorText
                .Cells(43, 2).Value = _reportSettings.AMOUNT_3
                .Cells(44, 2).Value = _reportSettings.AccountCode

                .Cells(47, 2).Value = _reportSettings.DetailExtraA
                .Cells(48, 2).Value = _reportSettings.Note2
                .Cells(49, 2).Value = _reportSettings.Note3
                ' B50 is written only when Note3 equals this exact text. Otherwise B50 keeps its
                ' earlier content.
                If _reportSettings.Note3 = "01-April-2010 to 31-March-2011" Then
                    .Cells(50, 2).Value = _reportSettings.Note4
                End If
                .Cells(51, 2).Value = _reportSettings.Note6
                .Cells(52, 2).Value = _reportSettings.Note7
            End With
            excelWS.Protect("WORKBOOK_PASSWORD")

            Dim destfilename As String
            Dim wb2 As Excel.Workbook
            ' The template workbook is read from the application's startup folder.
            destfilename = Application.StartupPath & "\Blank files.xlsm"
            'append the data from old worksheet
            excelFILE = Activation.AppStartup.ActiveFilePath
            excelSheet = "CombinedData"
            excelWB = DirectCast(GetObject(excelFILE), Excel.Workbook)
            excelWS = DirectCast(excelWB.Sheets(excelSheet), Excel.Worksheet)
            excelWB.Unprotect("WORKBOOK_PASSWORD")
            excelWS.Unprotect("WORKBOOK_PASSWORD")
            wb2 = DirectCast(GetObject(destfilename), Excel.Workbook)
            excelWS.Activate()
            excelWS.Visible = Excel.XlSheetVisibility.xlSheetVisible
            LastIndx = 0

            Dim wSheet1 As Excel.Worksheet
            wSheet1 = CType(wb2.Sheets(1), Excel.Worksheet)
            ' LastIndx is the number of rows in the template's used range. The copy takes columns
            ' A through BP for that many rows starting at row 1, so 26 rows copies A1:BP26 to
            ' A44:BP69.
            LastIndx = wSheet1.UsedRange.Rows.Count

            wSheet1.Range("A1:BP" & LastIndx).Copy(excelWS.Range("A44"))
            ' ColorTranslator.ToOle turns the RGB colour into the OLE colour integer that Excel's
            ' Interior.Color expects, and this fills column A at row LastIndx of the target sheet.
            excelWS.Range("A" & LastIndx).Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.FromArgb(255, 153, 204))
            excelWS.Protect("WORKBOOK_PASSWORD")

            destfilename = Application.StartupPath & "\Blank files.xlsm"
            'append the data from old worksheet
            excelFILE = Activation.AppStartup.ActiveFilePath
            excelSheet = "CombinedData"
            ' The workbook object from the first block is reused here, and only the sheet
            ' reference is fetched again.
            excelWS = DirectCast(excelWB.Sheets(excelSheet), Excel.Worksheet)
            excelWB.Unprotect("WORKBOOK_PASSWORD")
            excelWS.Unprotect("WORKBOOK_PASSWORD")

            Dim wb3 As Excel.Workbook
            Dim wSheet2 As Excel.Worksheet
            wb3 = DirectCast(GetObject(destfilename), Excel.Workbook)
            excelWS.Activate()
            excelWS.Visible = Excel.XlSheetVisibility.xlSheetVisible
            LastIndx = 0
            wSheet2 = CType(wb3.Sheets(1), Excel.Worksheet)
            ' LastIndx is read again from the freshly bound template, and the paste position below
            ' depends on it.
            LastIndx = wSheet2.UsedRange.Rows.Count

            ' The first block has rows 44 to 69, which is 26 rows, before this paste starts at
            ' A70. A longer first block moves this paste down to the row after it.
            wSheet2.Range("A1:BP" & LastIndx).Copy(excelWS.Range("A" & Math.Max(70, 44 + LastIndx)))
            ' The same fill is applied at the row number given by the new LastIndx.
            excelWS.Range("A" & LastIndx).Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.FromArgb(255, 153, 204))
            excelWS.Protect("WORKBOOK_PASSWORD")

            ' The template bound for the second block is closed before the target workbook is
            ' saved.
            wb3.Close()
            ' A single Save commits the writes to both sheets, and then Close releases the file.
            excelWB.Save()
            excelWS.Visible = Excel.XlSheetVisibility.xlSheetVisible
            excelWB.Close()

            excelWS = Nothing

            ' Assigning to the function name sets the value returned to the caller.
            RebuildWorkbookReport = True
        Catch ex As Exception
            RebuildWorkbookReport = False
            ' The user sees the exception message, and the caller receives False.
            MsgBox(ex.Message.ToString)
        End Try
    End Function

End Class
