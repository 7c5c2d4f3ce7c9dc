' Fills one worksheet of the shared source workbook with the fields of the current DetailRecord
' and HeaderRecord. The form type string in AppStartup.DownloadUrl chooses both the worksheet and
' the cell layout. The workbook, the selected sheet, the error text and the log writer all live on
' AppStartup, so the method works entirely through shared state and takes no parameters. After the
' cells are written it logs, ends the workbook's batch update and logs again; on any exception it
' logs the message and ends the update if the Try has not already done so. Four form types are
' handled; any other value writes no cells but still logs and ends the update.
Imports ExcelTestVB.Frm_ExcelUtility
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports System.Net.Sockets
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraEditors
Imports System.Math
Imports DevExpress.XtraEditors.Repository
Imports System.Security.Cryptography
Imports System.Web.Services
Imports System.Web
Imports WatiN.Core.Native.Windows
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes the current DetailRecord and HeaderRecord into the worksheet for the form type held
    ''' in AppStartup.DownloadUrl. Each form type has its own cell layout. The method then ends the
    ''' workbook update and logs the result, or logs the exception message and ends the update.
    ''' </summary>
    Private Sub FillReportSheet()
        ' Tracks whether EndUpdate has already run in the Try, so the Catch calls it only when
        ' needed and the update is ended at most once per call when the failure comes after
        ' EndUpdate.
        Dim updateEnded As Boolean = False
        ' The Try covers the sheet lookup, every cell write and conversion, and both log calls, so
        ' a failure at any of these points leads to the same Catch handling.
        Try
            ' inc is the zero-based column index used for most values; columns count from 0, so
            ' index 1 is the second column, the same column that Cells(0, 1) names with a literal.
            Dim inc As Integer = 0

            ' inc keeps this value for the whole method; none of the branches change it.
            inc = 1

            ' The branches test DownloadUrl against exact strings, including the embedded space in
            ' "ITNS 435E-A". Each branch first points AppStartup.DataSheet at its worksheet, so
            ' code reading DataSheet afterwards sees the sheet filled last.
            If AppStartup.DownloadUrl = "ITNS281" Then

                ' ITNS281, ITNS 435E-A and 26QB look up the worksheet with the same ReadString key
                ' and so share one sheet name; only 24Q uses a different key.
                AppStartup.DataSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(31610))
                With AppStartup.DataSheet
                    ' Rows 0 to 27 of column 1 take the account, deductor, DDO and challan fields
                    ' in a fixed order that is identical in all four branches.
                    .Cells(0, 1).SetValue(DetailRecord.AccountCode)
                    .Cells(1, inc).SetValue(DetailRecord.AccountName)
                    .Cells(2, inc).SetValue(DetailRecord.DeductorAddress1)
                    .Cells(3, inc).SetValue(DetailRecord.DeductorAddress2)
                    .Cells(4, inc).SetValue(DetailRecord.DeductorAddress3)
                    .Cells(5, inc).SetValue(DetailRecord.DeductorAddress4)
                    .Cells(6, inc).SetValue(DetailRecord.DeductorStateCode)
                    .Cells(7, inc).SetValue(DetailRecord.DeductorCity)
                    .Cells(8, inc).SetValue(DetailRecord.DeductorPincode)

                    .Cells(9, inc).SetValue(DetailRecord.DetailStateName)
                    .Cells(10, inc).SetValue(DetailRecord.DeductorCellNo)
                    .Cells(11, inc).SetValue(DetailRecord.DdoCode)
                    .Cells(12, inc).SetValue(DetailRecord.DdoName)
                    .Cells(13, inc).SetValue(DetailRecord.DdoTan)

                    .Cells(14, inc).SetValue(DetailRecord.DdoStateCode)
                    .Cells(15, inc).SetValue(DetailRecord.DetailCategory)
                    .Cells(16, inc).SetValue(DetailRecord.DdoAddress2)
                    .Cells(17, inc).SetValue(DetailRecord.DdoAddress3)
                    ' Note5 is the only deductor-block value placed outside column 1, one column
                    ' to the right of DdoAddress3 on the same row.
                    .Cells(17, 2).SetValue(DetailRecord.Note5)
                    .Cells(18, inc).SetValue(DetailRecord.DdoCity)

                    .Cells(19, inc).SetValue(DetailRecord.DdoPincode)
                    .Cells(20, inc).SetValue(DetailRecord.DdoEmail)
                    .Cells(21, inc).SetValue(DetailRecord.DdoCellNo)
                    .Cells(22, inc).SetValue(DetailRecord.DdoBranchCode)
                    .Cells(23, inc).SetValue(DetailRecord.DetailStateNameAlt)
                    .Cells(24, inc).SetValue(DetailRecord.ChallanNo)
                    .Cells(25, inc).SetValue(DetailRecord.ChallanDate)
                    .Cells(26, inc).SetValue(DetailRecord.DetailReference)
                    .Cells(27, inc).SetValue(DetailRecord.ChallanRemarks)

                    .Cells(31, inc).SetValue(DetailRecord.ChallanMode)

                    ' A dot is inserted after the first four characters: Mid(s, 1, 4) takes
                    ' characters 1 to 4 and Mid(s, 5, 6) takes up to six characters from the
                    ' fifth. For example, "20130401" becomes "2013.0401". A string of four or
                    ' fewer characters gives that text followed by a bare dot, and any characters
                    ' past the tenth are dropped.
                    .Cells(28, inc).SetValue(Mid(DetailRecord.Department, 1, 4) & "." & Mid(DetailRecord.Department, 5, 6))
                    ' In this layout the formatted period goes to row 30 and the mode label below
                    ' goes to row 29. The other three layouts use the reverse order: row 29 for
                    ' the period and row 30 for the label.
                    .Cells(30, inc).SetValue(Mid(DetailRecord.DetailFullPeriod, 1, 4) & "." & Mid(DetailRecord.DetailFullPeriod, 5, 6))
                    ' imspart is the first four characters of DetailFullPeriod, for example "2013"
                    ' from "20130401". It is the only variable part of each mode's label and note
                    ' texts.
                    Dim imspart As String = Mid(DetailRecord.DetailFullPeriod, 1, 4)
                    .Cells(31, inc).SetValue(DetailRecord.ChallanMode)

                    ' Only the exact modes OLTAS, NSDL, TIN and NB write the label at (29, 1) and
                    ' the texts at (4, 4) and (4, 5). Any other mode, including an empty one,
                    ' leaves those three cells with their previous content.
                    If DetailRecord.ChallanMode = "OLTAS" Then

                        .Cells(29, 1).SetValue("PAYMENT BANK NAME: " & imspart)
                        .Cells(4, 4).SetValue("Payment Bank BSR Code of " & imspart & " should be mention in DDO Bank/ Branch column")
                        .Cells(4, 5).SetValue("PAYMENT BANK NAME: " & imspart)
                    ElseIf DetailRecord.ChallanMode = "NSDL" Then
                        .Cells(29, 1).SetValue("NSDL " & imspart)

                        .Cells(4, 4).SetValue("NSDL BSR Code 800126 should be Mention in DDO Bank / Branch Column mention in BSR column " & imspart & " should be mention in DDO Bank/ Branch column")
                        .Cells(4, 5).SetValue("NSDL " & imspart)
                    ElseIf DetailRecord.ChallanMode = "TIN" Then
                        .Cells(29, 1).SetValue("TIN " & imspart)

                        .Cells(4, 4).SetValue("TIN BSR Code 1130126 should be Mention in DDO Bank / Branch Column mention in BSR column " & imspart & " should be mention in DDO Bank/ Branch column")
                        .Cells(4, 5).SetValue("TIN " & imspart)
                    ElseIf DetailRecord.ChallanMode = "NB" Then
                        ' For NB the label shows imspart plus one, so "2013" gives "Net Banking
                        ' BANK NAME: 2014". CDbl throws if imspart is not numeric text, for
                        ' example when the period is empty; the rest of the sheet is then skipped
                        ' and control passes to the Catch.
                        .Cells(29, 1).SetValue("Net Banking BANK NAME: " & (CDbl(imspart) + 1))

                        ' Val reads the leading number and returns 0 for non-numeric text. Because
                        ' + binds tighter than & in VB, the sum is formed before concatenation, so
                        ' "2013" yields "...Code of 2014 should...". The CDbl on the line above
                        ' runs first, so text that Val would turn into 0 never gets this far.
                        .Cells(4, 4).SetValue("Net Banking BSR Code of " & Val(imspart) + 1 & " should be mention in DDO Bank/ Branch column")
                        .Cells(4, 5).SetValue("Net Banking BANK NAME: " & Val(imspart) + 1)
                    End If


                    ' Rows 38 and 44 take the start and end texts; rows 42, 43 and 46 to 51 are
                    ' filled further down.
                    .Cells(38, inc).SetValue(DetailRecord.DetailStartText)

                    .Cells(44, inc).SetValue(DetailRecord.DetailEndText)
                    ' In this layout, column 4 from rows 8 to 23 alternates fixed texts with
                    ' values in the same column: amount, code, the header fields and the error
                    ' text. The other three layouts put each fixed text in column 4 and its value
                    ' beside it in column 5.
                    .Cells(8, 4).SetValue("25-JAN-2013")
                    .Cells(9, 4).SetValue(DetailRecord.AmountValue)
                    .Cells(10, 4).SetValue("12 Sample Street, Example Town-100001")
                    ' The code cell is written only when DetailCodeText is non-empty; Len of
                    ' Nothing is also 0, so a missing value is skipped as well. The number minus
                    ' one is stored, so "125" becomes 124. Non-numeric text makes CDbl throw, and
                    ' the remaining cells of this branch are not written.
                    If Len(DetailRecord.DetailCodeText) > 0 Then
                        .Cells(11, 4).SetValue(CDbl(DetailRecord.DetailCodeText) - 1)
                    End If
                    ' DetailNote goes to (14, 2) in every layout, so in this layout it sits on the
                    ' same row as a fixed text in column 4.
                    .Cells(14, 2).SetValue(DetailRecord.DetailNote)

                    .Cells(12, 4).SetValue("DR. JOHN SAMPLE")
                    ' HeaderRecord supplies the company code, batch number, currency, status and
                    ' note that sit on the odd rows between the fixed texts.
                    .Cells(13, 4).SetValue(HeaderRecord.CompanyCode)

                    .Cells(14, 4).SetValue("45 Example Road, Sample City - 200 002")

                    .Cells(15, 4).SetValue(HeaderRecord.BatchNumber)


                    ' _errorRecords must hold at least one element at this point. If it is empty
                    ' or missing, an exception is raised, the rest of this sheet is not written
                    ' and the Catch ends the update.
                    .Cells(15, 11).SetValue(_errorRecords(0).BranchName)

                    .Cells(16, 4).SetValue("CBDT")

                    .Cells(17, 4).SetValue(HeaderRecord.Currency)

                    .Cells(18, 4).SetValue("31-Mar-13")

                    .Cells(19, 4).SetValue(HeaderRecord.HeaderStatus)
                    .Cells(20, 4).SetValue("23-Apr-06")
                    .Cells(21, 4).SetValue(HeaderRecord.HeaderNote)
                    .Cells(22, 4).SetValue("25-Mar-13")
                    ' AppStartup.ErrorText is written as an ordinary cell value; it appears at
                    ' (23, 4) here and at (15, 5) in the other layouts.
                    .Cells(23, 4).SetValue(AppStartup.ErrorText)
                    ' Rows 42 to 51 use inc in this branch but a literal 1 in the others; both
                    ' refer to the same column because inc is 1.
                    .Cells(42, inc).SetValue(DetailRecord.NatureOfPayment)

                    ' AccountCode appears twice on the sheet, at (0, 1) and again here at row 43.
                    .Cells(43, inc).SetValue(DetailRecord.AccountCode)
                    .Cells(46, inc).SetValue(DetailRecord.DetailExtraA)
                    .Cells(47, inc).SetValue(DetailRecord.Note2)
                    .Cells(48, inc).SetValue(DetailRecord.Note3)
                    ' Note4 is written only when Note3 equals "YES" exactly, with the same case
                    ' and no extra spaces. Otherwise row 49 keeps its previous content.
                    If DetailRecord.Note3 = "YES" Then
                        .Cells(49, inc).SetValue(DetailRecord.Note4)
                    End If
                    .Cells(50, inc).SetValue(DetailRecord.Note6)
                    .Cells(51, inc).SetValue(DetailRecord.Note7)
                End With

            ElseIf AppStartup.DownloadUrl = "ITNS 435E-A" Then

                ' ITNS 435E-A, 26QB and 24Q write the same set of cells with the same values; they
                ' differ only in which worksheet is selected.
                AppStartup.DataSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(31610))
                With AppStartup.DataSheet
                    ' Rows 0 to 27 match the ITNS281 layout exactly, including Note5 at (17, 2).
                    .Cells(0, 1).SetValue(DetailRecord.AccountCode)
                    .Cells(1, inc).SetValue(DetailRecord.AccountName)
                    .Cells(2, inc).SetValue(DetailRecord.DeductorAddress1)
                    .Cells(3, inc).SetValue(DetailRecord.DeductorAddress2)
                    .Cells(4, inc).SetValue(DetailRecord.DeductorAddress3)
                    .Cells(5, inc).SetValue(DetailRecord.DeductorAddress4)
                    .Cells(6, inc).SetValue(DetailRecord.DeductorStateCode)
                    .Cells(7, inc).SetValue(DetailRecord.DeductorCity)
                    .Cells(8, inc).SetValue(DetailRecord.DeductorPincode)

                    .Cells(9, inc).SetValue(DetailRecord.DetailStateName)
                    .Cells(10, inc).SetValue(DetailRecord.DeductorCellNo)
                    .Cells(11, inc).SetValue(DetailRecord.DdoCode)
                    .Cells(12, inc).SetValue(DetailRecord.DdoName)
                    .Cells(13, inc).SetValue(DetailRecord.DdoTan)

                    .Cells(14, inc).SetValue(DetailRecord.DdoStateCode)
                    .Cells(15, inc).SetValue(DetailRecord.DetailCategory)
                    .Cells(16, inc).SetValue(DetailRecord.DdoAddress2)
                    .Cells(17, inc).SetValue(DetailRecord.DdoAddress3)
                    .Cells(17, 2).SetValue(DetailRecord.Note5)
                    .Cells(18, inc).SetValue(DetailRecord.DdoCity)

                    .Cells(19, inc).SetValue(DetailRecord.DdoPincode)
                    .Cells(20, inc).SetValue(DetailRecord.DdoEmail)
                    .Cells(21, inc).SetValue(DetailRecord.DdoCellNo)
                    .Cells(22, inc).SetValue(DetailRecord.DdoBranchCode)
                    .Cells(23, inc).SetValue(DetailRecord.DetailStateNameAlt)

                    .Cells(24, inc).SetValue(DetailRecord.ChallanNo)
                    .Cells(25, inc).SetValue(DetailRecord.ChallanDate)
                    .Cells(26, inc).SetValue(DetailRecord.DetailReference)
                    .Cells(27, inc).SetValue(DetailRecord.ChallanRemarks)
                    .Cells(31, inc).SetValue(DetailRecord.ChallanMode)
                    ' Department and the period use the same dot-after-four-characters format;
                    ' here the period goes to row 29 and the mode label to row 30.
                    .Cells(28, inc).SetValue(Mid(DetailRecord.Department, 1, 4) & "." & Mid(DetailRecord.Department, 5, 6))
                    .Cells(29, inc).SetValue(Mid(DetailRecord.DetailFullPeriod, 1, 4) & "." & Mid(DetailRecord.DetailFullPeriod, 5, 6))


                    ' Same derivation as in the first branch: for "20130401", imspart is "2013".
                    Dim imspart As String = Mid(DetailRecord.DetailFullPeriod, 1, 4)
                    .Cells(31, inc).SetValue(DetailRecord.ChallanMode)
                    ' As in the first branch, only the four exact modes write row 30 and the two
                    ' notes on row 4; other modes leave them unchanged.
                    If DetailRecord.ChallanMode = "OLTAS" Then
                        .Cells(30, 1).SetValue("PAYMENT BANK NAME: " & imspart)
                        .Cells(4, 4).SetValue("Payment Bank BSR Code of " & imspart & " should be mention in DDO Bank/ Branch column")
                        .Cells(4, 5).SetValue("PAYMENT BANK NAME: " & imspart)
                    ElseIf DetailRecord.ChallanMode = "NSDL" Then
                        .Cells(30, 1).SetValue("NSDL " & imspart)
                        .Cells(4, 4).SetValue("NSDL BSR Code 800126 should be Mention in DDO Bank / Branch Column mention in BSR column " & imspart & " should be mention in DDO Bank/ Branch column")
                        .Cells(4, 5).SetValue("NSDL " & imspart)
                    ElseIf DetailRecord.ChallanMode = "TIN" Then
                        .Cells(30, 1).SetValue("TIN " & imspart)
                        .Cells(4, 4).SetValue("TIN BSR Code 1130126 should be Mention in DDO Bank / Branch Column mention in BSR column " & imspart & " should be mention in DDO Bank/ Branch column")
                        .Cells(4, 5).SetValue("TIN " & imspart)
                    ElseIf DetailRecord.ChallanMode = "NB" Then
                        ' CDbl throws on non-numeric imspart and sends control to the Catch;
                        ' "2013" gives 2014 in all three NB texts.
                        .Cells(30, 1).SetValue("Net Banking BANK NAME: " & (CDbl(imspart) + 1))
                        .Cells(4, 4).SetValue("Net Banking BSR Code of " & Val(imspart) + 1 & " should be mention in DDO Bank/ Branch column")
                        .Cells(4, 5).SetValue("Net Banking BANK NAME: " & Val(imspart) + 1)
                    End If


                    .Cells(38, inc).SetValue(DetailRecord.DetailStartText)
                    .Cells(44, inc).SetValue(DetailRecord.DetailEndText)
                    ' Fixed texts sit in column 4 with their values in column 5 on rows 8 and 10
                    ' to 15. Row 9 is unused, and this layout writes neither the DetailCodeText
                    ' cell nor the _errorRecords cell, so an empty _errorRecords does not affect
                    ' it.
                    .Cells(8, 4).SetValue("25-JAN-2013")
                    ' The amount goes beside the first fixed text at (8, 5), rather than below it
                    ' at (9, 4) as in the ITNS281 layout.
                    .Cells(8, 5).SetValue(DetailRecord.AmountValue)
                    .Cells(14, 2).SetValue(DetailRecord.DetailNote)
                    .Cells(10, 4).SetValue("DR. JOHN SAMPLE")
                    .Cells(10, 5).SetValue(HeaderRecord.CompanyCode)

                    .Cells(11, 4).SetValue("45 Example Road, Sample City - 200 002")
                    .Cells(11, 5).SetValue(HeaderRecord.BatchNumber)
                    .Cells(12, 4).SetValue("CBDT")
                    .Cells(12, 5).SetValue(HeaderRecord.Currency)
                    .Cells(13, 4).SetValue("31-Mar-13")
                    .Cells(13, 5).SetValue(HeaderRecord.HeaderStatus)
                    .Cells(14, 4).SetValue("23-Apr-06")
                    .Cells(14, 5).SetValue(HeaderRecord.HeaderNote)
                    .Cells(15, 4).SetValue("25-Mar-13")
                    ' ErrorText shares row 15 with the last fixed text.
                    .Cells(15, 5).SetValue(AppStartup.ErrorText)
                    ' The tail rows 42 to 51 use the literal column 1, which is the same column as
                    ' inc.
                    .Cells(42, 1).SetValue(DetailRecord.NatureOfPayment)
                    .Cells(43, 1).SetValue(DetailRecord.AccountCode)

                    .Cells(46, 1).SetValue(DetailRecord.DetailExtraA)
                    .Cells(47, 1).SetValue(DetailRecord.Note2)
                    .Cells(48, 1).SetValue(DetailRecord.Note3)

                    ' The same exact "YES" test on Note3 controls whether row 49 is written.
                    If DetailRecord.Note3 = "YES" Then
                        .Cells(49, 1).SetValue(DetailRecord.Note4)
                    End If
                    .Cells(50, 1).SetValue(DetailRecord.Note6)
                    .Cells(51, 1).SetValue(DetailRecord.Note7)
                End With

            ElseIf AppStartup.DownloadUrl = "26QB" Then

                ' 26QB selects the same worksheet as the two branches above and writes exactly the
                ' cells of the ITNS 435E-A layout.
                AppStartup.DataSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(31610))
                With AppStartup.DataSheet
                    .Cells(0, 1).SetValue(DetailRecord.AccountCode)
                    .Cells(1, inc).SetValue(DetailRecord.AccountName)
                    .Cells(2, inc).SetValue(DetailRecord.DeductorAddress1)
                    .Cells(3, inc).SetValue(DetailRecord.DeductorAddress2)
                    .Cells(4, inc).SetValue(DetailRecord.DeductorAddress3)
                    .Cells(5, inc).SetValue(DetailRecord.DeductorAddress4)
                    .Cells(6, inc).SetValue(DetailRecord.DeductorStateCode)
                    .Cells(7, inc).SetValue(DetailRecord.DeductorCity)
                    .Cells(8, inc).SetValue(DetailRecord.DeductorPincode)

                    .Cells(9, inc).SetValue(DetailRecord.DetailStateName)
                    .Cells(10, inc).SetValue(DetailRecord.DeductorCellNo)
                    .Cells(11, inc).SetValue(DetailRecord.DdoCode)
                    .Cells(12, inc).SetValue(DetailRecord.DdoName)
                    .Cells(13, inc).SetValue(DetailRecord.DdoTan)
                    .Cells(14, inc).SetValue(DetailRecord.DdoStateCode)

                    .Cells(15, inc).SetValue(DetailRecord.DetailCategory)

                    .Cells(16, inc).SetValue(DetailRecord.DdoAddress2)
                    .Cells(17, inc).SetValue(DetailRecord.DdoAddress3)
                    .Cells(17, 2).SetValue(DetailRecord.Note5)
                    .Cells(18, inc).SetValue(DetailRecord.DdoCity)
                    .Cells(19, inc).SetValue(DetailRecord.DdoPincode)
                    .Cells(20, inc).SetValue(DetailRecord.DdoEmail)

                    .Cells(21, inc).SetValue(DetailRecord.DdoCellNo)
                    .Cells(22, inc).SetValue(DetailRecord.DdoBranchCode)
                    .Cells(23, inc).SetValue(DetailRecord.DetailStateNameAlt)
                    .Cells(24, inc).SetValue(DetailRecord.ChallanNo)
                    .Cells(25, inc).SetValue(DetailRecord.ChallanDate)
                    .Cells(26, inc).SetValue(DetailRecord.DetailReference)
                    .Cells(27, inc).SetValue(DetailRecord.ChallanRemarks)
                    .Cells(31, inc).SetValue(DetailRecord.ChallanMode)

                    ' Same dot-after-four-characters format: "20130401" becomes "2013.0401" in row
                    ' 29.
                    .Cells(28, inc).SetValue(Mid(DetailRecord.Department, 1, 4) & "." & Mid(DetailRecord.Department, 5, 6))
                    .Cells(29, inc).SetValue(Mid(DetailRecord.DetailFullPeriod, 1, 4) & "." & Mid(DetailRecord.DetailFullPeriod, 5, 6))


                    ' imspart takes the first four characters of the period and feeds the label
                    ' and notes below.
                    Dim imspart As String = Mid(DetailRecord.DetailFullPeriod, 1, 4)
                    .Cells(31, inc).SetValue(DetailRecord.ChallanMode)
                    ' Only OLTAS, NSDL, TIN or NB change rows 30 and 4; other modes leave them as
                    ' they were.
                    If DetailRecord.ChallanMode = "OLTAS" Then

                        .Cells(30, 1).SetValue("PAYMENT BANK NAME: " & imspart)
                        .Cells(4, 4).SetValue("Payment Bank BSR Code of " & imspart & " should be mention in DDO Bank/ Branch column")
                        .Cells(4, 5).SetValue("PAYMENT BANK NAME: " & imspart)
                    ElseIf DetailRecord.ChallanMode = "NSDL" Then
                        .Cells(30, 1).SetValue("NSDL " & imspart)
                        .Cells(4, 4).SetValue("NSDL BSR Code 800126 should be Mention in DDO Bank / Branch Column mention in BSR column " & imspart & " should be mention in DDO Bank/ Branch column")
                        .Cells(4, 5).SetValue("NSDL " & imspart)
                    ElseIf DetailRecord.ChallanMode = "TIN" Then
                        .Cells(30, 1).SetValue("TIN " & imspart)
                        .Cells(4, 4).SetValue("TIN BSR Code 1130126 should be Mention in DDO Bank / Branch Column mention in BSR column " & imspart & " should be mention in DDO Bank/ Branch column")
                        .Cells(4, 5).SetValue("TIN " & imspart)
                    ElseIf DetailRecord.ChallanMode = "NB" Then
                        ' CDbl throws on non-numeric imspart, ending this branch through the
                        ' Catch; with "2013" the label shows 2014.
                        .Cells(30, 1).SetValue("Net Banking BANK NAME: " & (CDbl(imspart) + 1))
                        .Cells(4, 4).SetValue("Net Banking BSR Code of " & Val(imspart) + 1 & " should be mention in DDO Bank/ Branch column")
                        .Cells(4, 5).SetValue("Net Banking BANK NAME: " & Val(imspart) + 1)
                    End If

                    .Cells(38, inc).SetValue(DetailRecord.DetailStartText)
                    .Cells(44, inc).SetValue(DetailRecord.DetailEndText)
                    ' Fixed texts in column 4 are paired with values in column 5 on rows 8 and 10
                    ' to 15, the same pairing as the ITNS 435E-A layout.
                    .Cells(8, 4).SetValue("25-JAN-2013")

                    .Cells(8, 5).SetValue(DetailRecord.AmountValue)
                    .Cells(14, 2).SetValue(DetailRecord.DetailNote)
                    .Cells(10, 4).SetValue("DR. JOHN SAMPLE")
                    .Cells(10, 5).SetValue(HeaderRecord.CompanyCode)
                    .Cells(11, 4).SetValue("45 Example Road, Sample City - 200 002")
                    .Cells(11, 5).SetValue(HeaderRecord.BatchNumber)
                    .Cells(12, 4).SetValue("CBDT")
                    .Cells(12, 5).SetValue(HeaderRecord.Currency)
                    .Cells(13, 4).SetValue("31-Mar-13")
                    .Cells(13, 5).SetValue(HeaderRecord.HeaderStatus)
                    .Cells(14, 4).SetValue("23-Apr-06")
                    .Cells(14, 5).SetValue(HeaderRecord.HeaderNote)
                    .Cells(15, 4).SetValue("25-Mar-13")
                    .Cells(15, 5).SetValue(AppStartup.ErrorText)
                    .Cells(42, 1).SetValue(DetailRecord.NatureOfPayment)
                    .Cells(43, 1).SetValue(DetailRecord.AccountCode)

                    .Cells(46, 1).SetValue(DetailRecord.DetailExtraA)
                    .Cells(47, 1).SetValue(DetailRecord.Note2)
                    .Cells(48, 1).SetValue(DetailRecord.Note3)

                    ' Row 49 is written only when Note3 is exactly "YES".
                    If DetailRecord.Note3 = "YES" Then
                        .Cells(49, 1).SetValue(DetailRecord.Note4)
                    End If

                    .Cells(50, 1).SetValue(DetailRecord.Note6)
                    .Cells(51, 1).SetValue(DetailRecord.Note7)
                End With


            ElseIf AppStartup.DownloadUrl = "24Q" Then

                ' 24Q is the only form type that uses ReadString key 32446 to choose its
                ' worksheet. Apart from that, its cells match the ITNS 435E-A and 26QB layouts.
                AppStartup.DataSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(32446))
                With AppStartup.DataSheet
                    .Cells(0, 1).SetValue(DetailRecord.AccountCode)

                    .Cells(1, inc).SetValue(DetailRecord.AccountName)
                    .Cells(2, inc).SetValue(DetailRecord.DeductorAddress1)
                    .Cells(3, inc).SetValue(DetailRecord.DeductorAddress2)
                    .Cells(4, inc).SetValue(DetailRecord.DeductorAddress3)
                    .Cells(5, inc).SetValue(DetailRecord.DeductorAddress4)
                    .Cells(6, inc).SetValue(DetailRecord.DeductorStateCode)
                    .Cells(7, inc).SetValue(DetailRecord.DeductorCity)
                    .Cells(8, inc).SetValue(DetailRecord.DeductorPincode)

                    .Cells(9, inc).SetValue(DetailRecord.DetailStateName)
                    .Cells(10, inc).SetValue(DetailRecord.DeductorCellNo)
                    .Cells(11, inc).SetValue(DetailRecord.DdoCode)
                    .Cells(12, inc).SetValue(DetailRecord.DdoName)
                    .Cells(13, inc).SetValue(DetailRecord.DdoTan)
                    .Cells(14, inc).SetValue(DetailRecord.DdoStateCode)
                    .Cells(15, inc).SetValue(DetailRecord.DetailCategory)
                    .Cells(16, inc).SetValue(DetailRecord.DdoAddress2)

                    .Cells(17, inc).SetValue(DetailRecord.DdoAddress3)
                    .Cells(17, 2).SetValue(DetailRecord.Note5)
                    .Cells(18, inc).SetValue(DetailRecord.DdoCity)
                    .Cells(19, inc).SetValue(DetailRecord.DdoPincode)
                    .Cells(20, inc).SetValue(DetailRecord.DdoEmail)
                    .Cells(21, inc).SetValue(DetailRecord.DdoCellNo)
                    .Cells(22, inc).SetValue(DetailRecord.DdoBranchCode)

                    .Cells(23, inc).SetValue(DetailRecord.DetailStateNameAlt)
                    .Cells(24, inc).SetValue(DetailRecord.ChallanNo)
                    .Cells(25, inc).SetValue(DetailRecord.ChallanDate)
                    .Cells(26, inc).SetValue(DetailRecord.DetailReference)
                    .Cells(27, inc).SetValue(DetailRecord.ChallanRemarks)
                    .Cells(31, inc).SetValue(DetailRecord.ChallanMode)

                    ' Department and period are written to rows 28 and 29 in the four-characters,
                    ' dot, rest form.
                    .Cells(28, inc).SetValue(Mid(DetailRecord.Department, 1, 4) & "." & Mid(DetailRecord.Department, 5, 6))
                    .Cells(29, inc).SetValue(Mid(DetailRecord.DetailFullPeriod, 1, 4) & "." & Mid(DetailRecord.DetailFullPeriod, 5, 6))

                    Dim imspart As String = Mid(DetailRecord.DetailFullPeriod, 1, 4)

                    .Cells(31, inc).SetValue(DetailRecord.ChallanMode)

                    ' Only the four exact modes write the label at (30, 1) and the notes at (4, 4)
                    ' and (4, 5).
                    If DetailRecord.ChallanMode = "OLTAS" Then
                        .Cells(30, 1).SetValue("PAYMENT BANK NAME: " & imspart)
                        .Cells(4, 4).SetValue("Payment Bank BSR Code of " & imspart & " should be mention in DDO Bank/ Branch column")
                        .Cells(4, 5).SetValue("PAYMENT BANK NAME: " & imspart)
                    ElseIf DetailRecord.ChallanMode = "NSDL" Then
                        .Cells(30, 1).SetValue("NSDL " & imspart)
                        .Cells(4, 4).SetValue("NSDL BSR Code 800126 should be Mention in DDO Bank / Branch Column mention in BSR column " & imspart & " should be mention in DDO Bank/ Branch column")
                        .Cells(4, 5).SetValue("NSDL " & imspart)
                    ElseIf DetailRecord.ChallanMode = "TIN" Then
                        .Cells(30, 1).SetValue("TIN " & imspart)
                        .Cells(4, 4).SetValue("TIN BSR Code 1130126 should be Mention in DDO Bank / Branch Column mention in BSR column " & imspart & " should be mention in DDO Bank/ Branch column")
                        .Cells(4, 5).SetValue("TIN " & imspart)
                    ElseIf DetailRecord.ChallanMode = "NB" Then
                        ' As in the other branches, CDbl throws on non-numeric imspart; "2013"
                        ' gives 2014.
                        .Cells(30, 1).SetValue("Net Banking BANK NAME: " & (CDbl(imspart) + 1))
                        .Cells(4, 4).SetValue("Net Banking BSR Code of " & Val(imspart) + 1 & " should be mention in DDO Bank/ Branch column")
                        .Cells(4, 5).SetValue("Net Banking BANK NAME: " & Val(imspart) + 1)
                    End If
                    .Cells(38, inc).SetValue(DetailRecord.DetailStartText)
                    .Cells(44, inc).SetValue(DetailRecord.DetailEndText)
                    ' Fixed text and value pairs occupy columns 4 and 5 on rows 8 and 10 to 15.
                    .Cells(8, 4).SetValue("25-JAN-2013")
                    .Cells(8, 5).SetValue(DetailRecord.AmountValue)
                    .Cells(14, 2).SetValue(DetailRecord.DetailNote)


                    .Cells(10, 4).SetValue("DR. JOHN SAMPLE")
                    .Cells(10, 5).SetValue(HeaderRecord.CompanyCode)
                    .Cells(11, 4).SetValue("45 Example Road, Sample City - 200 002")
                    .Cells(11, 5).SetValue(HeaderRecord.BatchNumber)
                    .Cells(12, 4).SetValue("CBDT")
                    .Cells(12, 5).SetValue(HeaderRecord.Currency)
                    .Cells(13, 4).SetValue("31-Mar-13")
                    .Cells(13, 5).SetValue(HeaderRecord.HeaderStatus)
                    .Cells(14, 4).SetValue("23-Apr-06")
                    .Cells(14, 5).SetValue(HeaderRecord.HeaderNote)
                    .Cells(15, 4).SetValue("25-Mar-13")
                    .Cells(15, 5).SetValue(AppStartup.ErrorText)


                    .Cells(42, 1).SetValue(DetailRecord.NatureOfPayment)

                    .Cells(43, 1).SetValue(DetailRecord.AccountCode)
                    .Cells(46, 1).SetValue(DetailRecord.DetailExtraA)
                    .Cells(47, 1).SetValue(DetailRecord.Note2)
                    .Cells(48, 1).SetValue(DetailRecord.Note3)

                    ' Note4 is written only on an exact "YES".
                    If DetailRecord.Note3 = "YES" Then
                        .Cells(49, 1).SetValue(DetailRecord.Note4)
                    End If
                    .Cells(50, 1).SetValue(DetailRecord.Note6)
                    .Cells(51, 1).SetValue(DetailRecord.Note7)
                End With

            End If

            ' This point is reached when the selected branch finished without an exception, or
            ' when no branch matched. The two WriteLog calls bracket EndUpdate: one runs before it
            ' and one after, both with the same third argument.
            AppStartup.WriteLog(StringDecoder.ReadString(32481), StringDecoder.ReadString(32506), StringDecoder.ReadString(32565))
            ' If any write or conversion above fails, the Catch logs and ends the update instead
            ' of this call.
            AppStartup.SourceWorkbook.EndUpdate()
            ' The flag is set only after EndUpdate returns. If EndUpdate itself throws, the flag
            ' stays False and the Catch calls EndUpdate once more.
            updateEnded = True
            ' If this log call throws, the flag is already True, so the Catch only logs the
            ' message.
            AppStartup.WriteLog(StringDecoder.ReadString(32594), StringDecoder.ReadString(32619), StringDecoder.ReadString(32565))
        Catch ex As Exception
            ' The exception message is logged under the form's Name. The exception is not
            ' rethrown, so the caller gets no error and cannot tell how many cells were written
            ' before the failure.
            AppStartup.WriteLog(ex.Message, Me.Name, StringDecoder.ReadString(32156))
            ' Cells written before the failure stay in the workbook. The update is ended here only
            ' when the Try did not reach its own EndUpdate.
            If Not updateEnded Then AppStartup.SourceWorkbook.EndUpdate()
        End Try
    End Sub

End Class
