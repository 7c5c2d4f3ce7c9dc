' Converts a free-text section description into a short section code string, for use by the rest
' of the partial Frm_ExcelUtility form.
#Region "Imports"
Imports System
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet.Commands
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports ADP.BalanceConfirmations
Imports DevExpress.XtraSpreadsheet.Menu
Imports DevExpress.Office.Utils
Imports Support.BL
Imports Brasatia.BL
Imports WatiN.Core
Imports Support.Web_Scrap
Imports DevExpress.LookAndFeel

#End Region 'Imports
Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Trims and upper-cases the input in each test and returns the code of the first branch whose
    ''' labels match. For example, "  dividend " becomes "DIVIDEND" and returns "194". Several
    ''' different labels share a code: the interest labels all give "194A", and the MISC, GEB and
    ''' NTPC labels all give "194C".
    ''' </summary>
    Public Function getSectionCode27(section As String) As String
        ' A runtime error in any comparison moves on to the next statement instead of reaching the
        ' caller, so the caller still gets whatever value has been assigned by then.
        On Error Resume Next

        ' Matching ignores case and leading or trailing spaces, but inner spacing and punctuation
        ' must match exactly. For example, "PAYMENT  COMMISSION" with two spaces falls through to
        ' "ON1".
        If UCase(Trim(section)) = "PAYMENT COMMISSION" Then
            getSectionCode27 = "194H"
        ElseIf UCase(Trim(section)) = "DIVIDEND" Then
            getSectionCode27 = "194"
        ElseIf UCase(Trim(section)) = "BSR INTEREST" Or UCase(Trim(section)) = "INTEREST ON PO (I.E. FD)" Then
            getSectionCode27 = "194A"
        ElseIf UCase(Trim(section)) = "SR INTEREST" Or UCase(Trim(section)) = "RD OTHERS" Then
            getSectionCode27 = "194A"
        ElseIf UCase(Trim(section)) = "NSC ACCRUED INTEREST" Or UCase(Trim(section)) = "SAVING BANK INTEREST (JOINT A/C.)" Then
            getSectionCode27 = "194A"
        ElseIf UCase(Trim(section)) = "NSC ACCRUED INTEREST - PRINCIPALS" Or UCase(Trim(section)) = "SAVING BANK INTEREST (SENIOR CITIZEN A/C.)" Then
            getSectionCode27 = "194A"
        ElseIf UCase(Trim(section)) = "IFT LOAN" Or UCase(Trim(section)) = "SECURITY ADVISOR" Then
            getSectionCode27 = "192A"
        ElseIf UCase(Trim(section)) = "ACCRUED INTEREST - SUBORDINATED LIABILITY ARRANGEMENT (GROUP)" Or UCase(Trim(section)) = "I.HEALTH CLUB ANNUAL FEES" Then
            getSectionCode27 = "194"
        ElseIf UCase(Trim(section)) = "ACCRUED INTEREST - LONG TERM PROVISIONS (GROUP)" Or UCase(Trim(section)) = "DIRECTORS SITTING FEES EQUITY SHARE" Then
            getSectionCode27 = "194"
        ElseIf UCase(Trim(section)) = "GENERAL INDUCTION HRD" Or UCase(Trim(section)) = "GENERAL INDUCTION AREA" Then
            getSectionCode27 = "194J"
        ElseIf UCase(Trim(section)) = "DSF (HRD AREA)" Or UCase(Trim(section)) = "DSF (AREAS)" Then
            getSectionCode27 = "194J"
        ElseIf UCase(Trim(section)) = "MISC" Or UCase(Trim(section)) = "MISC (AREAS)" Then
            getSectionCode27 = "194C"
        ElseIf UCase(Trim(section)) = "ONGC" Or UCase(Trim(section)) = "ONGC SITE" Then
            getSectionCode27 = "194O"
        ElseIf UCase(Trim(section)) = "GEB" Or UCase(Trim(section)) = "GUVNL" Then
            getSectionCode27 = "194C"
        ElseIf UCase(Trim(section)) = "NTPC(GAS)" Or UCase(Trim(section)) = "NTPC(ELECTRICAL)" Then
            getSectionCode27 = "194C"
        ElseIf UCase(Trim(section)) = "GIFT RECEIVE" Then
            getSectionCode27 = "206C"
        ElseIf UCase(Trim(section)) = "OTHERS" Or UCase(Trim(section)) = "Others" Then
            getSectionCode27 = "195"
        Else
            getSectionCode27 = "ON1"
        End If

    End Function
End Class
