' Finds one record in a worksheet and copies it into the shared AppStartup.BatchItems array at the
' form's _recordIndex position. The lookup matches a numeric serial, and the first matching row
' wins. Each call that finds a match fills the current slot and advances _recordIndex, so repeated
' calls with different serials build the batch in call order.
Imports System.IO.File
Imports System.IO.StringReader
Imports System.Windows.Forms
Imports MySql.Data.MySqlClient
Imports RegistrationCommn
Imports WatiN.Core
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports Rectangle = System.Drawing.Rectangle
Imports System.Net.Mail
Imports Activation


Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Scans the sheet for the first row whose serial in column 0 equals iDODSrno and copies it
    ''' into BatchItems at _recordIndex. Rows whose serial is not a number are skipped. Any
    ''' exception is logged and ends the scan.
    ''' </summary>
    Private Sub StoreMatchingRow(ByVal iDODSrno As Double)

        ' The sheet is picked by a decoded name and stored in shared AppStartup state, replacing
        ' the previous one. This runs before the Try, so an error here is not logged by this
        ' method's handler.
        AppStartup.ReportSheet = SpreadsheetControl1.Document.Worksheets(StringDecoder.ReadString(29510))

        ' The bottom row of the used range bounds the scan.
        Dim dataRange As Range = AppStartup.ReportSheet.GetDataRange()

        Try
            ' The Double counter is used directly as a cell row index, which relies on implicit
            ' numeric conversion.
            Dim I As Double
            Dim sheet As Worksheet = AppStartup.ReportSheet

            ' Row indexes are zero-based, so the scan starts at the fourth row and skips rows 0 to
            ' 2.
            For I = 3 To dataRange.BottomRowIndex
                ' An empty serial ends the scan even if rows below it hold data.
                If sheet.Cells(I, 0).DisplayText = "" Then Exit For
                ' This makes index _recordIndex exist before any field is written. When no row
                ' matches, the slot stays but _recordIndex does not advance, so the next call
                ' writes into the same slot.
                ReDim Preserve AppStartup.BatchItems(_recordIndex)

                ' A serial that is not a number is skipped, so the scan goes on to the rows below.
                If IsNumeric(sheet.Cells(I, 0).DisplayText) AndAlso CDbl(sheet.Cells(I, 0).DisplayText) = iDODSrno Then
                    ' Val turns the shown text into a number, so "12" gives 12.
                    AppStartup.BatchItems(_recordIndex).sSrno = Val(sheet.Cells(I, 0).DisplayText)
                    AppStartup.BatchItems(_recordIndex).sSheetName = ItemType
                    AppStartup.BatchItems(_recordIndex).sDODTDSDt = sheet.Cells(I, 1).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODFstName = sheet.Cells(I, 2).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODLstName = sheet.Cells(I, 3).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODPanNo = sheet.Cells(I, 4).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODPanNo_New = sheet.Cells(I, 4).DisplayText

                    AppStartup.BatchItems(_recordIndex).sDODPurchDt = sheet.Cells(I, 5).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODName = sheet.Cells(I, 5).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODUPC = sheet.Cells(I, 6).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODUPC2 = sheet.Cells(I, 7).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODQty = sheet.Cells(I, 8).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODTDSCD = sheet.Cells(I, 9).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODTCSGSTCD = sheet.Cells(I, 10).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODTCSSTCD = sheet.Cells(I, 11).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODTCSAmtToBill = sheet.Cells(I, 12).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODTCSSTRate = sheet.Cells(I, 13).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODTCSGSTRate = sheet.Cells(I, 14).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODTCSSTAmt = sheet.Cells(I, 15).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODTCSGSTAmt = sheet.Cells(I, 16).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODTCSSTCITDetails = sheet.Cells(I, 17).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODTCSGSTCITDetails = sheet.Cells(I, 18).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODCustGSTIN = sheet.Cells(I, 19).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODPanNo_New = sheet.Cells(I, 20).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODName = sheet.Cells(I, 21).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODServiceCatg = sheet.Cells(I, 22).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODPANBuy = sheet.Cells(I, 23).DisplayText
                    ' The identifier is kept as the cell shows it, letters included.
                    AppStartup.BatchItems(_recordIndex).sDODGSTINBuy = sheet.Cells(I, 24).DisplayText & ""
                    AppStartup.BatchItems(_recordIndex).sDODRRNNo = sheet.Cells(I, 25).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODRRNDt = sheet.Cells(I, 26).DisplayText
                    AppStartup.BatchItems(_recordIndex).sServiceFor = sheet.Cells(I, 27).DisplayText
                    AppStartup.BatchItems(_recordIndex).sOrgnl_Doc_Nm = StringDecoder.ReadString(28448)
                    ' Val returns 0 for text with no leading number, so "abc" gives 0 and "3x"
                    ' gives 3. Columns 46, 47 and 49 are read, and column 48 is not.
                    AppStartup.BatchItems(_recordIndex).sTypeOfProduct = Val(sheet.Cells(I, 49).DisplayText & "")
                    AppStartup.BatchItems(_recordIndex).sTypeOfProduct_IssueDate = sheet.Cells(I, 46).DisplayText
                    AppStartup.BatchItems(_recordIndex).sTypeOfProduct_ExpiryDt = sheet.Cells(I, 47).DisplayText
                    ' Columns 20 and 21 also feed these two fields, so each of those columns fills
                    ' two fields.
                    AppStartup.BatchItems(_recordIndex).sNature_Of_Rmtnce = sheet.Cells(I, 20).DisplayText
                    AppStartup.BatchItems(_recordIndex).sRNGLICNo = sheet.Cells(I, 21).DisplayText

                    ' Exit Sub stops at the first match, so later rows with the same serial are
                    ' ignored.
                    _recordIndex += 1
                    Exit Sub
                End If
            Next
        Catch ex As Exception
            ' If an exception is raised partway through the copy, fields already written stay in
            ' the slot and _recordIndex is not advanced.
            AppStartup.WriteLog(ex, Me.Name, StringDecoder.ReadString(82828))
        End Try
    End Sub

End Class
