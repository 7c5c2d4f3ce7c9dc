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

        AppStartup.ReportSheet = SpreadsheetControl1.Document.Worksheets(StringDecoder.ReadString(29510))

        Dim r2 As Range = AppStartup.ReportSheet.GetDataRange()

        Try
            Dim I As Double
            Dim W1 As Worksheet = AppStartup.ReportSheet

            ' Rows 0 to 2 are skipped, so data starts at the fourth sheet row. Indexes are
            ' zero-based.
            For I = 3 To r2.BottomRowIndex
                ' The first blank serial ends the scan, even if rows below it hold data.
                If CType(W1.Cells(I, 0), Range).DisplayText = "" Then Exit For
                ' Grows the array before the match test so that _recordIndex is a valid slot. For
                ' example, an index of 2 gives slots 0 to 2. Preserve keeps the earlier records.
                ReDim Preserve AppStartup.BatchItems(_recordIndex)

                ' A serial that is not a number is skipped, so the scan goes on to the rows below.
                If IsNumeric(CType(W1.Cells(I, 0), Range).DisplayText) AndAlso CDbl(CType(W1.Cells(I, 0), Range).DisplayText) = iDODSrno Then
                    AppStartup.BatchItems(_recordIndex).sSrno = Val(CType(W1.Cells(I, 0), Range).DisplayText)
                    AppStartup.BatchItems(_recordIndex).sSheetName = ItemType
                    AppStartup.BatchItems(_recordIndex).sDODTDSDt = CType(W1.Cells(I, 1), Range).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODFstName = CType(W1.Cells(I, 2), Range).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODLstName = CType(W1.Cells(I, 3), Range).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODPanNo = CType(W1.Cells(I, 4), Range).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODPanNo_New = CType(W1.Cells(I, 4), Range).DisplayText

                    AppStartup.BatchItems(_recordIndex).sDODPurchDt = CType(W1.Cells(I, 5), Range).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODName = CType(W1.Cells(I, 5), Range).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODUPC = CType(W1.Cells(I, 6), Range).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODUPC2 = CType(W1.Cells(I, 7), Range).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODQty = CType(W1.Cells(I, 8), Range).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODTDSCD = CType(W1.Cells(I, 9), Range).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODTCSGSTCD = CType(W1.Cells(I, 10), Range).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODTCSSTCD = CType(W1.Cells(I, 11), Range).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODTCSAmtToBill = CType(W1.Cells(I, 12), Range).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODTCSSTRate = CType(W1.Cells(I, 13), Range).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODTCSGSTRate = CType(W1.Cells(I, 14), Range).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODTCSSTAmt = CType(W1.Cells(I, 15), Range).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODTCSGSTAmt = CType(W1.Cells(I, 16), Range).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODTCSSTCITDetails = CType(W1.Cells(I, 17), Range).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODTCSGSTCITDetails = CType(W1.Cells(I, 18), Range).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODCustGSTIN = CType(W1.Cells(I, 19), Range).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODPanNo_New = CType(W1.Cells(I, 20), Range).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODName = CType(W1.Cells(I, 21), Range).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODServiceCatg = CType(W1.Cells(I, 22), Range).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODPANBuy = CType(W1.Cells(I, 23), Range).DisplayText
                    ' The identifier is kept as the cell shows it, letters included.
                    AppStartup.BatchItems(_recordIndex).sDODGSTINBuy = CType(W1.Cells(I, 24), Range).DisplayText & ""
                    AppStartup.BatchItems(_recordIndex).sDODRRNNo = CType(W1.Cells(I, 25), Range).DisplayText
                    AppStartup.BatchItems(_recordIndex).sDODRRNDt = CType(W1.Cells(I, 26), Range).DisplayText
                    AppStartup.BatchItems(_recordIndex).sServiceFor = CType(W1.Cells(I, 27), Range).DisplayText
                    AppStartup.BatchItems(_recordIndex).sOrgnl_Doc_Nm = StringDecoder.ReadString(28448)
                    ' Columns 49, 46 and 47 are read out of order and past column 27.
                    AppStartup.BatchItems(_recordIndex).sTypeOfProduct = Val(CType(W1.Cells(I, 49), Range).DisplayText & "")
                    AppStartup.BatchItems(_recordIndex).sTypeOfProduct_IssueDate = CType(W1.Cells(I, 46), Range).DisplayText
                    AppStartup.BatchItems(_recordIndex).sTypeOfProduct_ExpiryDt = CType(W1.Cells(I, 47), Range).DisplayText
                    '***32882-------
                    AppStartup.BatchItems(_recordIndex).sNature_Of_Rmtnce = CType(W1.Cells(I, 20), Range).DisplayText
                    AppStartup.BatchItems(_recordIndex).sRNGLICNo = CType(W1.Cells(I, 21), Range).DisplayText

                    ' The index advances only on a match. Exit Sub means that only the first
                    ' matching row is stored.
                    _recordIndex += 1
                    Exit Sub
                End If
            Next
        Catch ex As Exception
            AppStartup.WriteLog(ex, Me.Name, StringDecoder.ReadString(82828))
        End Try
    End Sub

End Class
